' Returns every period indicator as a list by delegating to PeriodIndicatorDM.
Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziPeriodIndicator

		Public Shared Function GetAll() As IList(Of PeriodIndicator)
			Return PeriodIndicatorDM.GetAll()
		End Function

	End Class

End Namespace
