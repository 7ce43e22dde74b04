' Returns SAP HouseBankAccounts business objects whose Browser is bound to DSC1 rows: either all
' rows, or those whose Account equals the given value with single quotes doubled. Nothing here
' releases the returned objects, so they stay alive in the caller's hands.
Namespace DAL
Public Class HouseBankAccountsDM

    Public Shared Function GetAll() As SAPbobsCOM.HouseBankAccounts

        Dim result As SAPbobsCOM.HouseBankAccounts
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM ""DSC1""")
        Return result

    End Function

    Public Shared Function GetByAccount(account As String) As SAPbobsCOM.HouseBankAccounts

        Dim result As SAPbobsCOM.HouseBankAccounts
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM ""DSC1"" WHERE ""Account"" = '" & Replace(account, "'", "''") & "'")
        Return result

    End Function

End Class
End Namespace
