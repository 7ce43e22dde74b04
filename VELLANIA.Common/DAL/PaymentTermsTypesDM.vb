' Returns an SAP PaymentTermsTypes business object whose Browser is bound to all OCTG rows ordered
' by PymntGroup. The object is not released here.
Namespace DAL
Public Class PaymentTermsTypesDM

    Public Shared Function GetAll() As SAPbobsCOM.PaymentTermsTypes

        Dim result As SAPbobsCOM.PaymentTermsTypes
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPaymentTermsTypes)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM ""OCTG"" ORDER BY ""PymntGroup""")
        Return result

    End Function

End Class
End Namespace
