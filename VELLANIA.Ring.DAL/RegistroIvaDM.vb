' Produces the VAT register dataset for a period by querying B1_VatView. BuildSql chooses which
' date to filter on and adds a standard block, a block of rows marked ISACQ with negated amounts,
' or both. It wraps them in a derived table X and filters by the register's series.
' GetDataSetRegistroIva runs the query and copies each record into a typed DsRptRegistroIVA row.
' Any failure, including a bad cast while reading, is rethrown as a LastSqlException with the SQL.
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports System.Reflection
Imports VELLANIA.Common.Servizi

Public Class RegistroIvaDM

    ''' <summary>
    ''' std and isAcq choose which blocks are queried, and daData and aData bound the period
    ''' inclusively on the date chosen by tipoData.
    ''' </summary>
    Public Shared Function GetDataSetRegistroIva(r As RegistroIvaDefinizione, std As Boolean, isAcq As Boolean, daData As Date, aData As Date, tipoData As EnumTipoDataIVA) As DsRptRegistroIVA

        Dim recs As Recordset
        Dim row As DsRptRegistroIVA.RegistroIvaDataTableRow
        Dim ds As New DsRptRegistroIVA
        Dim t As DsRptRegistroIVA.RegistroIvaDataTableDataTable = ds.RegistroIvaDataTable
        Dim sql As String = ""

        sql = BuildSql(r, std, isAcq, daData, aData, tipoData)
        Try
            recs = B1Helper.ExecuteQuery(sql)
            ' The With block covers the whole loop, so every .Item call reads the current record
            ' of recs.
            With recs.Fields
                While Not recs.EoF

                    row = t.NewRegistroIvaDataTableRow

                    row.TipoRec = CStr(.Item("TipoRec").Value)
                    row.AbsEntry = CInt(.Item("AbsEntry").Value)
                    row.Code = CStr(.Item("Code").Value)
                    row.VatName = CStr(.Item("VatName").Value)

                    row.SrcObjAbs = CInt(.Item("SrcObjAbs").Value)
                    row.SrcObjType = CStr(.Item("SrcObjType").Value)
                    ' The printable document type is derived from the same SrcObjType code stored
                    ' in SrcObjType.
                    row.SrcObjTypeStr = ServiziDocumento.GetCodiceTipoDocumento(CStr(.Item("SrcObjType").Value))
                    row.DocNum = CInt(.Item("DocNum").Value)
                    row.VatPercent = CDec(.Item("VatPercent").Value)
                    row.DocDate = CDate(.Item("DocDate").Value)
                    row.TaxDate = CDate(.Item("TaxDate").Value)
                    row.Canceled = CStr(.Item("Canceled").Value)
                    row.CardName = CStr(.Item("CardName").Value)
                    row.LicTradNum = CStr(.Item("LicTradNum").Value)
                    row.AddID = CStr(.Item("AddID").Value)
                    row.NumAtCard = CStr(.Item("NumAtCard").Value)
                    row.BaseSum = CDec(.Item("BaseSum").Value)
                    row.VatSum = CDec(.Item("VatSum").Value)

                    ' And binds tighter than Or, so the deduct sum is left null for every row of a
                    ' VenditaEAcquisto or Vendita register, and for an Acquisto register only on
                    ' ISACQ rows. Standard Acquisto rows get the value.
                    If r.Tipo = RegistroIvaDefinizione.EnumTipo.VenditaEAcquisto Or
                       r.Tipo = RegistroIvaDefinizione.EnumTipo.Vendita Or
                       r.Tipo = RegistroIvaDefinizione.EnumTipo.Acquisto And
                       row.TipoRec = "ISACQ" Then
                        row.SetDeductSumMenoEqSumNull()
                    Else
                        row.DeductSumMenoEqSum = CDec(.Item("DeductSumMenoEqSum").Value)
                    End If

                    row.BaseSumFc = CDec(.Item("BaseSumFc").Value)
                    row.VatSumFc = CDec(.Item("VatSumFc").Value)
                    row.DocCur = CStr(.Item("DocCur").Value)
                    row.CrditDebit = CStr(.Item("CrditDebit").Value)
                    row.Series = CInt(.Item("Series").Value)
                    row.SeriesName = CStr(.Item("SeriesName").Value)

                    t.AddRegistroIvaDataTableRow(row)
                    recs.MoveNext()
                End While
            End With
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Both blocks must keep identical column names in the same order, because they are joined by
    ''' UNION ALL and the caller reads the columns by name.
    ''' </summary>
    Private Shared Function BuildSql(r As RegistroIvaDefinizione, std As Boolean, isAcq As Boolean, daData As Date, aData As Date, tipoData As EnumTipoDataIVA) As String

        Dim sql As String = ""
        Dim sqlField As String = ""

        ' DataCompetenzaIVA filters on DocDate and DataIVA filters on VatDate.
        Select Case tipoData
            Case EnumTipoDataIVA.DataCompetenzaIVA
                sqlField = "DocDate"
            Case EnumTipoDataIVA.DataIVA
                sqlField = "VatDate"
        End Select

        sql = "SELECT * FROM ("

        ' The standard block keeps non-deferred rows, plus deferred rows only for the listed
        ' document types. It groups by document, VAT code and percentage, so each row is one VAT
        ' line of a document.
        If std Then
            'Sono documenti accodati standard SAP oppure de-accodati in presenza della causale
            sql &= "SELECT 'STD' AS ""TipoRec"", T0.""AbsEntry"", T0.""Code"", MIN(T0.""Name"") AS ""VatName"", T0.""SrcObjAbs"", T0.""SrcObjType"", T0.""DocNum"", 
    T0.""VatPercent"", T0.""DocDate"", MIN(T0.""TaxDate"") AS ""TaxDate"", MIN(T0.""CANCELED"") AS ""Canceled"", 
    MIN(T0.""CardName"") AS ""CardName"", MIN(T0.""LicTradNum"") AS ""LicTradNum"", MIN(T0.""AddID"") AS ""AddID"", 
    MIN(T0.""NumAtCard"") AS ""NumAtCard"", SUM(T0.""BaseSum"") AS ""BaseSum"",  
    SUM(T0.""VatSum"") AS ""VatSum"", SUM(T0.""DeductSum"" - T0.""EqSum"") AS ""DeductSumMenoEqSum"",  
    SUM(T0.""BaseSumFc"") AS ""BaseSumFc"", SUM(T0.""VatSumFc"") AS ""VatSumFc"",  
    MIN(T0.""DocCur"") AS ""DocCur"", T0.""CrditDebit"", MIN(T0.""Series"") AS ""Series"", MIN(T2.""SeriesName"") AS ""SeriesName""
FROM ""B1_VatView"" T0  
    LEFT OUTER JOIN ""NNM1"" T2 ON T2.""Series"" = T0.""Series""  
WHERE  
( 
   T0.""Isdeferred"" = 'N' 
		--Prende: fatture vendita/acquisto, fatture anticipo vendita/acquisto, Note di credito vendita/acquisto 
   OR (T0.""Isdeferred"" = 'Y' AND T0.""SrcObjType"" IN ('13', '18', '203', '204', '14', '19')) 
)  
" &
     String.Format("AND T0.""{0}"" BETWEEN '", sqlField) & daData.ToSql & "' AND '" & aData.ToSql & "'" & vbCrLf

            sql &= "GROUP BY T0.""AbsEntry"", T0.""Code"", T0.""SrcObjAbs"", T0.""SrcObjType"", T0.""DocNum"", T0.""IsAcq"", T0.""VatPercent"", T0.""DocDate"", T0.""CrditDebit"", T0.""Isdeferred"""

            ' The UNION ALL is emitted only when the second block follows, so a single block stays
            ' valid SQL.
            If isAcq Then
                sql &= vbCrLf & "UNION ALL " & vbCrLf
            End If
        End If

        ' The ISACQ block reads the same view restricted to IsAcq = 'Y' and negates every amount,
        ' giving a counter-entry for each such line. Rows of the two blocks are told apart by
        ' TipoRec.
        If isAcq Then
            'Sono documenti accodati in presenza dell'opzione generica di accodamento  ISACQ
            sql &= "SELECT 'ISACQ' AS ""TipoRec"", T0.""AbsEntry"", T0.""Code"", MIN(T0.""Name"") AS ""VatName"", T0.""SrcObjAbs"", T0.""SrcObjType"", T0.""DocNum"", 
    T0.""VatPercent"", T0.""DocDate"", MIN(T0.""TaxDate"") AS ""TaxDate"", MIN(T0.""CANCELED"") AS ""Canceled"",  
    MIN(T0.""CardName"") AS ""CardName"", MIN(T0.""LicTradNum"") AS ""LicTradNum"", MIN(T0.""AddID"") AS ""AddID"", 
    MIN(T0.""NumAtCard"") AS ""NumAtCard"", -1 * SUM(T0.""BaseSum"") AS ""BaseSum"",  
    -1 * SUM(T0.""VatSum"") AS ""VatSum"", -1 * SUM(T0.""DeductSum"" - T0.""EqSum"") AS ""DeductSumMenoEqSum"", -1 * SUM(T0.""BaseSumFc"") AS ""BaseSumFc"",  
    -1 * SUM(T0.""VatSumFc"") AS ""VatSumFc"", 
    MIN(T0.""DocCur"") AS ""DocCur"", T0.""CrditDebit"", MIN(T0.""Series"") AS ""Series"", MIN(T2.""SeriesName"") AS ""SeriesName""
FROM ""B1_VatView"" T0  
    LEFT OUTER JOIN ""NNM1"" T2 ON T2.""Series"" = T0.""Series""  
WHERE  
( 
   T0.""Isdeferred"" = 'N' 
		--Prende: fatture vendita/acquisto, fatture anticipo vendita/acquisto, Note di credito vendita/acquisto 
   OR (T0.""Isdeferred"" = 'Y' AND T0.""SrcObjType"" IN ('13', '18', '203', '204', '14', '19')) 
)  
AND T0.""IsAcq"" = 'Y'
" &
     String.Format("AND T0.""{0}"" BETWEEN '", sqlField) & daData.ToSql & "' AND '" & aData.ToSql & "'
GROUP BY T0.""AbsEntry"", T0.""Code"", T0.""SrcObjAbs"", T0.""SrcObjType"", T0.""DocNum"", T0.""IsAcq"", T0.""VatPercent"", T0.""DocDate"", T0.""CrditDebit"", T0.""Isdeferred"""
        End If

        sql &= ") AS X" & vbCrLf

        'Filtro sulle serie
        If r.Series.Any Then
            ' Each series adds an OR term. With series 10 in normal mode and series 20 in
            ' Sollecita mode, the filter becomes WHERE (X."Series" = 10) OR (X."Series" = 20 AND
            ' X."TipoRec" = 'ISACQ'), so series 20 shows only ISACQ rows. With no series, no
            ' filter is added.
            Dim clause As String = ""
            For Each s As RegistroIvaSerie In r.Series
                clause &= " OR (X.""Series"" = " & CStr(s.Serie)
                If s.ModoSelezioneReverseCharge = RegistroIvaSerie.EnumModoSelezioneReverseCharge.Sollecita Then
                    clause &= " AND X.""TipoRec"" = 'ISACQ'"
                End If
                clause &= ")"
            Next
            ' Substring(4) removes the leading " OR".
            sql &= "WHERE " & clause.Substring(4) 'tolgo l'OR iniziale.
        End If

        Return sql
    End Function
End Class
