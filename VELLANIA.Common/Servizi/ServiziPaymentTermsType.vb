' Returns every payment terms type by delegating to PaymentTermsTypesDM.
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL
Namespace Servizi
	Public Class ServiziPaymentTermsType

		Public Shared Function GetAll() As PaymentTermsTypes
			Return PaymentTermsTypesDM.GetAll()
		End Function

	End Class
End Namespace
