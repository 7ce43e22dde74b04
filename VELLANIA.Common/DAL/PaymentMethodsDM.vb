' Returns SAP WizardPaymentMethods business objects that browse OPYM payment methods ordered by
' PayMethCod. GetAllUscita selects rows with Type 'O', and GetAllEntrata rows with Type 'I'.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class PaymentMethodsDM

    Public Shared Function GetAllUscita() As SAPbobsCOM.WizardPaymentMethods

        Dim result As SAPbobsCOM.WizardPaymentMethods
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oWizardPaymentMethods)
        ' Each call creates a new business object that this class does not release. The caller
        ' moves through the filtered rows with its Browser.
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM ""OPYM"" WHERE ""Type"" = 'O' ORDER BY ""PayMethCod""")
        Return result

    End Function

    Public Shared Function GetAllEntrata() As SAPbobsCOM.WizardPaymentMethods

        Dim result As SAPbobsCOM.WizardPaymentMethods
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oWizardPaymentMethods)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM ""OPYM"" WHERE ""Type"" = 'I' ORDER BY ""PayMethCod""")
        Return result

    End Function

End Class
End Namespace
