' Builds ChartOfAccounts objects that browse OACT rows. GetContiBancheInterne lists accounts
' referenced as GLAccount in DSC1. EseguiQuery assembles a WHERE clause from the optional criteria
' of a ChartOfAccountsQuery, and GetGroupMask reads the GroupMask of a single account.
Imports System.Linq
Imports VELLANIA.Common.BO.Query

Namespace DAL
Public Class ChartOfAccountsDM

    Public Shared Function GetContiBancheInterne() As SAPbobsCOM.ChartOfAccounts
        Dim coa As SAPbobsCOM.ChartOfAccounts = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oChartOfAccounts)
        ' GROUP BY collapses duplicates when one account is linked to several DSC1 rows.
        coa.Browser.Recordset = DAL.B1Helper.ExecuteQuery(
            "SELECT A.""AcctCode"", A.""AcctName"" FROM ""OACT"" A INNER JOIN ""DSC1"" B ON A.""AcctCode"" = B.""GLAccount"" GROUP BY A.""AcctCode"", A.""AcctName"" ORDER BY A.""AcctName""")
        Return coa
    End Function

    Public Shared Function GetGroupMask(codiceConto As String) As Integer
        Dim rec As SAPbobsCOM.Recordset = DAL.B1Helper.ExecuteQuery("SELECT ""GroupMask"" FROM OACT Where ""AcctCode"" = '" & Replace(codiceConto, "'", "''") & "'")
        If rec.EoF Then
            ' -1 is returned when the account code does not exist.
            Return -1
        End If
        Return rec.Fields.Item("GroupMask").Value
    End Function

    Public Shared Function EseguiQuery(q As ChartOfAccountsQuery) As SAPbobsCOM.ChartOfAccounts

        Dim filter As String = ""
        Dim ordine As String = ""

        ' Every criterion starts with " AND ", so the assembled filter always begins with that
        ' five-character prefix.
        If q.Postable.HasValue Then filter &= " AND ""Postable"" = '" & If(q.Postable.Value, "Y", "N") & "' "

        If q.Drawer.HasValue Then filter &= " AND ""GroupMask"" = " & q.Drawer.Value

        If q.Finanse.HasValue Then filter &= " AND ""Finanse"" = '" & If(q.Finanse.Value, "Y", "N") & "' "

        ' Keeps accounts that have no DSC1 row, using the A alias of the main query.
        If q.NonAssociatiABancheInterne = True Then filter &= " AND NOT EXISTS (SELECT 1 FROM ""DSC1"" B WHERE B.""GLAccount"" = A.""AcctCode"") "

        ' Codes are quote-doubled and joined so the list reads ('a', 'b').
        If q.ListaCodiciConto.Any Then filter &= String.Format(" AND A.""AcctCode"" IN ('{0}')", String.Join("', '", q.ListaCodiciConto.Select(Function(codice) Replace(codice, "'", "''"))))

        If q.OrdinaPerNomeConto = True Then ordine = " ORDER BY A.""AcctName"""

        ' Dropping the first five characters removes the leading " AND ". For example, " AND
        ' "Postable" = 'Y' " becomes "WHERE "Postable" = 'Y' ".
        If filter.Length > 0 Then filter = "WHERE " & filter.Substring(5)

        Dim sql As String

        sql = "SELECT * FROM ""OACT"" A "
        sql &= filter
        sql &= ordine

        Dim coa As SAPbobsCOM.ChartOfAccounts = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oChartOfAccounts)
        Try
            coa.Browser.Recordset = DAL.B1Helper.ExecuteQuery(sql)
            Return coa
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

    End Function

End Class
End Namespace
