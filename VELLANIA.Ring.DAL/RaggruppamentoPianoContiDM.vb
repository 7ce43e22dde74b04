' Reads account-grouping codes and names from the @BRABENEX_RAGPIANOCON user table through SAP
' Business One recordsets returned by B1Helper.ExecuteQuery. One method returns every grouping.
' The other builds a query limited to the groupings reached by the lines of given purchase
' invoices and purchase credit notes, joining each line's account in OACT to its grouping. Each
' result row becomes a RaggruppamentoPianoConti with Codice and Descrizione.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class RaggruppamentoPianoContiDM

    ''' <summary>
    ''' Builds one SELECT per document table, and only for the types that appear among the
    ''' documents. Each SELECT starts with " UNION " so the pieces can be concatenated, and the
    ''' leading one is stripped later. Example: purchase invoices 10 and 12 with no credit notes
    ''' give SELECT ... FROM [PCH1] ... IN (10, 12) GROUP BY ..., with no RPC1 part. With no
    ''' matching documents no query runs and the list is empty.
    ''' </summary>
    Public Shared Function GetDocumentiRaggruppati(docs As IList(Of Documento)) As IList(Of RaggruppamentoPianoConti)
        Dim sql As String
        Dim whrPCH1 As String = ""
        Dim whrRPC1 As String = ""
        Dim row As SAPbobsCOM.Recordset
        Dim ragr As New List(Of RaggruppamentoPianoConti)
        Dim sqlFinale As String = ""
        sql = " UNION SELECT DISTINCT C.[Code], C.[Name] " &
            "FROM [PCH1] A INNER JOIN [OACT] B ON A.[AcctCode] = B.[AcctCode] " &
            "LEFT OUTER JOIN [@BRABENEX_RAGPIANOCON] C ON B.[U_BRABENEX_RAGGRUPPA] = C.[Code] " &
            "WHERE A.[DocEntry] IN ("
        For Each doc In docs.Where(Function(d) d.ObjectType = SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
            ' Each entry is prefixed with ", " and Substring(2) below drops the first separator,
            ' so entries 10 and 12 give "10, 12".
            whrPCH1 += ", " + doc.DocEntry.ToString()
        Next
        ' Count on a String counts its characters, so this is true once at least one invoice was
        ' appended.
        If whrPCH1.Count > 0 Then
            sql += whrPCH1.Substring(2) + ") GROUP BY C.[Code], C.[Name]"
            sqlFinale += sql
        End If

        sql = " UNION SELECT DISTINCT C.[Code], C.[Name] " &
            "FROM [RPC1] A INNER JOIN [OACT] B ON A.[AcctCode] = B.[AcctCode] " &
            "LEFT OUTER JOIN [@BRABENEX_RAGPIANOCON] C ON B.[U_BRABENEX_RAGGRUPPA] = C.[Code] " &
            "WHERE A.[DocEntry] IN ("
        For Each doc In docs.Where(Function(d) d.ObjectType = SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)
            whrRPC1 += ", " + doc.DocEntry.ToString()
        Next
        If whrRPC1.Count > 0 Then
            sql += whrRPC1.Substring(2) + ") GROUP BY C.[Code], C.[Name]"
            sqlFinale += sql
        End If

        If sqlFinale.Length > 0 Then
            ' Substring(7) removes the seven-character " UNION " at the start of the first piece,
            ' then the bracket-quoted names are converted to double quotes.
            sqlFinale = sqlFinale.Substring(7).ReplaceSquareBracketsToDoubleQuotes
            row = B1Helper.ExecuteQuery(sqlFinale)
            Do While Not row.EoF
                Dim riga As New RaggruppamentoPianoConti
                riga.Codice = row.Fields.Item("Code").Value.ToString
                ' Rows with an empty code, as produced by the outer join when an account has no
                ' matching grouping, get a fixed label instead of a name.
                If riga.Codice = "" Then
                    riga.Descrizione = "** Conti senza raggruppamento **"
                Else
                    riga.Descrizione = row.Fields.Item("Name").Value.ToString
                End If
                ragr.Add(riga)
                row.MoveNext()
            Loop
        End If

        Return ragr
    End Function

    ''' <summary>
    ''' Loads every grouping without a filter; a query or read failure is wrapped in
    ''' LastSqlException carrying the SQL text.
    ''' </summary>
    Public Shared Function GetAll() As IList(Of RaggruppamentoPianoConti)
        Dim rows As IList(Of RaggruppamentoPianoConti) = New List(Of RaggruppamentoPianoConti)
        Dim row As SAPbobsCOM.Recordset
        Const _SQL As String = "SELECT ""Code"", ""Name"" FROM ""@BRABENEX_RAGPIANOCON"""
        Dim x As RaggruppamentoPianoConti
        Try
            row = B1Helper.ExecuteQuery(_SQL)
            Do While Not row.EoF
                x = New RaggruppamentoPianoConti
                x.Codice = row.Fields.Item("Code").Value.ToString
                x.Descrizione = row.Fields.Item("Name").Value.ToString
                rows.Add(x)
                row.MoveNext()
            Loop
            Return rows
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}", ex, _SQL)
        End Try
    End Function

End Class
