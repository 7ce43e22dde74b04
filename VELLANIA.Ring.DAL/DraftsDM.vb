' Reads draft documents from the company database through SAPbobsCOM recordsets.
' GetNumFattureAcquisto and GetFattureAcquisto apply the same filter, by CardCode, ObjType '18'
' and a tipoBozza-dependent condition on U_BRABENEX_TIPOBOZZA; the first counts the matches and
' the second loads each one as a Documents object by DocEntry. GetBozzeTrasformazione builds a
' filtered query over 'B' drafts and maps each row into a DtoBozza.
' GetSqlBozzeDaTrasformareVerifica only returns SQL text that totals draft lines per account, VAT
' group and currency, and does not run it. Each method that runs a query wraps any failure in a
' LastSqlException that carries the SQL text.
Imports VELLANIA.Ring.BO
Imports Microsoft.VisualBasic.FileIO
Imports VELLANIA.Common.AddOn

Imports VELLANIA.Common.DAL


Public Class DraftsDM

    Public Shared Function GetNumFattureAcquisto(ByVal codFornitore As String, ByVal tipoBozza As EnumTipoBozza) As Integer
        Dim rst As SAPbobsCOM.Recordset = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Dim sql As String = $"SELECT COUNT(*) FROM ""ODRF"" WHERE ""CardCode"" = '{codFornitore.ToSql}' AND ""ObjType"" = '18'"
        ' A tipoBozza value not listed here adds no condition, so every draft with ObjType '18'
        ' for that supplier is matched.
        Select Case tipoBozza
            Case EnumTipoBozza.None
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" IS NULL"
            Case EnumTipoBozza.Smaterializzazione
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" = 'B'"
            Case EnumTipoBozza.Materializzazione
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" = 'M'"
        End Select
        Try
            rst.DoQuery(sql)
            If rst.EoF Then
                Return 0
            Else
                ' The COUNT value is converted implicitly to the Integer result.
                Return rst.Fields.Item(0).Value
            End If
        Catch ex As Exception
            ' The method name and the failing SQL go into the exception so the caller can see
            ' which query failed.
            Throw New LastSqlException(String.Format("Errore in {0}", System.Reflection.MethodBase.GetCurrentMethod().Name), ex, sql)
        End Try
    End Function

    Public Shared Function GetFattureAcquisto(ByVal codFornitore As String, ByVal tipoBozza As EnumTipoBozza) As IList(Of SAPbobsCOM.Documents)
        Dim lst As New List(Of SAPbobsCOM.Documents)
        Dim obj As SAPbobsCOM.Documents
        Dim rst As SAPbobsCOM.Recordset = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Dim sql As String = $"SELECT ""DocEntry"" FROM ""ODRF"" WHERE ""CardCode"" = '{codFornitore.ToSql}' AND ""ObjType"" = '18'"
        Select Case tipoBozza
            Case EnumTipoBozza.None
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" IS NULL"
            Case EnumTipoBozza.Smaterializzazione
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" = 'B'"
            Case EnumTipoBozza.Materializzazione
                sql &= " AND ""U_BRABENEX_TIPOBOZZA"" = 'M'"
        End Select
        ' Ordering by DocEntry returns the list in ascending key order.
        sql &= " ORDER BY ""DocEntry"""
        Try
            rst.DoQuery(sql)
            While rst.EoF = False
                ' A new Drafts object is needed for each row, because GetByKey loads data into the
                ' object; reusing one instance would leave every list entry pointing at the last
                ' draft loaded.
                obj = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oDrafts)
                ' Rows whose GetByKey fails are skipped without error, so the list can be shorter
                ' than the query result.
                If obj.GetByKey(rst.Fields.Item("DocEntry").Value) Then
                    lst.Add(obj)
                End If
                rst.MoveNext()
            End While
            Return lst
        Catch ex As Exception
            Throw New LastSqlException(String.Format("Errore in {0}", System.Reflection.MethodBase.GetCurrentMethod().Name), ex, sql)
        End Try
    End Function

    ''' <summary>
    ''' Each Nothing or empty filter argument adds no condition; only the 'B' type condition is
    ''' always applied.
    ''' </summary>
    Public Shared Function GetBozzeTrasformazione(ByVal daData As Date?, ByVal aData As Date?, ByVal tipoDocBozza As String, ByVal soloAperti As Boolean, idSerie As Integer?) As IList(Of DtoBozza)
        Dim lst As New List(Of DtoBozza)
        Dim sql As String = ""
        Dim where As String = ""

        Try
            'Recupero bozze
            sql = "SELECT A.[ObjType], A.[DocEntry], A.[DocStatus], A.[DocNum], A.[DocDate], A.[TaxDate], A.[CardCode], A.[CardName], A.[DocCur], A.[DocTotal], A.[DocTotalFC], A.[Comments], A.[NumAtCard], A.[Series], B.[U_CONAI], C.[SeriesName] FROM [ODRF] AS [A] LEFT OUTER JOIN [@BRABENEX_DOCTESTEST] AS [B] ON A.[DocEntry] = B.[U_DocEntry] AND B.[U_ObjType] = '" & 112.ToString & "' INNER JOIN [NNM1] C ON A.[Series] = C.[Series] "

            where &= " AND A.[U_BRABENEX_TIPOBOZZA] = 'B'"

            If daData IsNot Nothing Then
                where &= " AND A.[DocDate] >= '" & daData.Value.ToString("yyyyMMdd") & "' "
            End If
            If aData IsNot Nothing Then
                where &= " AND A.[DocDate] <= '" & aData.Value.ToString("yyyyMMdd") & "' "
            End If
            If tipoDocBozza IsNot Nothing AndAlso tipoDocBozza <> "" Then
                where &= " AND A.[ObjType] = '" & tipoDocBozza.ToSql & "'"
            End If
            If soloAperti Then
                where &= " AND A.[DocStatus] = 'O'"
            End If
            If idSerie IsNot Nothing Then
                where &= String.Format(" AND A.[Series] = {0}", idSerie.Value)
            End If

            ' Each condition starts with " AND " (5 characters), and Substring(5) removes the
            ' first one, e.g. " AND A.[DocStatus] = 'O'" becomes " WHERE A.[DocStatus] = 'O'". The
            ' 'B' condition means where is never empty here.
            If where <> "" Then
                where = " WHERE " & where.Substring(5)
            End If


            sql &= where & " ORDER BY A.[DocDate], A.[DocEntry]"
            ' The query is written with square brackets and converted to double-quoted identifiers
            ' before it runs.
            sql = sql.ReplaceSquareBracketsToDoubleQuotes

            Dim o As DtoBozza
            Dim rstPart As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql)
            Dim flds = rstPart.Fields
            While rstPart.EoF = False
                o = New DtoBozza
                ' ObjType is always "112", while DocObjectCode keeps the row's own ObjType.
                o.ObjType = 112.ToString
                o.DocEntry = flds.Item("DocEntry").Value
                o.DocObjectCode = flds.Item("ObjType").Value.ToString
                o.NumDoc = flds.Item("DocNum").Value
                o.NumeroRiferimento = flds.Item("NumAtCard").Value.ToString
                o.DataReg = flds.Item("DocDate").Value
                ' Dates that DateIsNull treats as empty are stored as Nothing rather than as a
                ' placeholder date.
                If DateIsNull(o.DataReg) Then
                    o.DataReg = Nothing
                End If
                o.DataDoc = flds.Item("TaxDate").Value

                If DateIsNull(o.DataDoc) Then
                    o.DataDoc = Nothing
                End If
                ' Any status other than 'O' is shown as "Chiuso".
                If flds.Item("DocStatus").Value.ToString = "O" Then
                    o.Stato = "Aperto"
                Else
                    o.Stato = "Chiuso"
                End If
                o.CardCode = flds.Item("CardCode").Value.ToString
                o.CardName = flds.Item("CardName").Value.ToString
                o.Divisa = flds.Item("DocCur").Value.ToString
                ' The foreign-currency total is used when it is nonzero, otherwise the local
                ' total, e.g. DocTotalFC 0 and DocTotal 120 give TotDoc 120.
                If CDbl(flds.Item("DocTotalFC").Value) <> 0 Then
                    o.TotDoc = flds.Item("DocTotalFC").Value
                Else
                    o.TotDoc = flds.Item("DocTotal").Value
                End If
                o.Osservazioni = flds.Item("Comments").Value.ToString
                ' U_CONAI comes from a left join, so it is DBNull when no @BRABENEX_DOCTESTEST row
                ' matches; only "Y" gives True.
                If Not flds.Item("U_CONAI").Value Is System.DBNull.Value Then
                    If flds.Item("U_CONAI").Value.ToString = "Y" Then
                        o.CONAI = True
                    Else
                        o.CONAI = False
                    End If
                Else
                    o.CONAI = False
                End If
                o.IdSerie = flds.Item("Series").Value
                o.NomeSerie = flds.Item("SeriesName").Value
                lst.Add(o)

                rstPart.MoveNext()
            End While


            Return lst
        Catch ex As Exception
            Throw New LastSqlException(String.Format("Errore in {0}", System.Reflection.MethodBase.GetCurrentMethod().Name), ex, sql)
        End Try
    End Function


    ''' <summary>
    ''' entries must not be Nothing. An empty list adds no WHERE clause, so the query covers every
    ''' draft that has matching lines. For {5, 9}, i becomes ", 5, 9" and the condition becomes "IN
    ''' (5, 9)".
    ''' </summary>
    Public Shared Function GetSqlBozzeDaTrasformareVerifica(ByVal entries As List(Of Integer)) As String
        Dim i = ""
        Dim sqlCondizione = ""
        ' For EUR lines, the sums use the local columns LineTotal, VatSum and GTotal, and for
        ' other currencies the foreign ones; the header total likewise depends on DocCur.
        Dim sql As String =
"SELECT CAST(A.[ObjType] AS NVARCHAR(100)) AS [ObjType], A.[DocEntry], A.[Series], E.[SeriesName], A.[NumAtCard], A.[DocNum], A.[DocDate], A.[TaxDate], A.[CardCode], A.[CardName], B.[AcctCode], C.[AcctName], B.[VatGroup], D.[Name], B.[Currency], CAST(SUM(CASE B.[Currency] WHEN 'EUR' THEN B.[LineTotal] ELSE B.[TotalFrgn] END) AS NUMERIC(19,6)) AS [Imponibile], CAST(SUM(CASE B.[Currency] WHEN 'EUR' THEN B.[VatSum] ELSE B.[VatSumFrgn] END) AS NUMERIC(19,6)) AS [Imposta], CAST(SUM(CASE B.[Currency] WHEN 'EUR' THEN B.[GTotal] ELSE B.[GTotalFC] END) AS NUMERIC(19,6)) AS [TotRiga], A.[DocCur], CAST(CASE A.[DocCur] WHEN 'EUR' THEN A.[DocTotal] ELSE A.[DocTotalFC] END AS NUMERIC(19,6)) AS [DocTotal] " &
"FROM [ODRF] A " &
"INNER JOIN [DRF1] B ON A.[DocEntry] = B.[DocEntry] " &
"INNER JOIN [OACT] C ON B.[AcctCode] = C.[AcctCode] " &
"INNER JOIN [OVTG] D ON B.[VatGroup] = D.[Code] " &
"INNER JOIN [NNM1] E ON A.[Series] = E.[Series] "
        If entries.Count > 0 Then
            For Each el In entries
                i &= ", " & el.ToString
            Next
            sqlCondizione = " WHERE A.[DocEntry] IN (" & i.Substring(2) & ")"
        End If

        sql &= sqlCondizione

        ' The DocTotal CASE expression is selected without aggregation, so it has to appear in the
        ' GROUP BY as well.
        sql &= " GROUP BY A.[ObjType], A.[DocEntry], A.[Series], E.[SeriesName], A.[NumAtCard], A.[DocNum], A.[DocDate], A.[TaxDate], A.[CardCode], A.[CardName], B.[AcctCode], C.[AcctName], B.[VatGroup], D.[Name], B.[Currency], A.[DocCur], CASE A.[DocCur] WHEN 'EUR' THEN A.[DocTotal] ELSE A.[DocTotalFC] END"
        sql = sql.ReplaceSquareBracketsToDoubleQuotes
        Return sql
    End Function

End Class
