' Exposes the two BusinessPartnerGroupsDM lookups, GetAllCliente and GetAllFornitore, as shared
' functions that return DI API BusinessPartnerGroups objects.
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL
Namespace Servizi
	Public Class ServiziBusinessPartnerGroups

		Public Shared Function GetAllCliente() As BusinessPartnerGroups
			Return BusinessPartnerGroupsDM.GetAllCliente()
		End Function

		Public Shared Function GetAllFornitore() As BusinessPartnerGroups
			Return BusinessPartnerGroupsDM.GetAllFornitore()
		End Function
	End Class
End Namespace
