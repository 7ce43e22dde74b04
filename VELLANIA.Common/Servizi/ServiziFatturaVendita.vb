' Passes a sales invoice number to FatturaVenditaDM, which fills the two ByRef paid-to-date
' amounts for the caller.
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziFatturaVendita

		Public Shared Sub GetDatiPagamentoByNumero(ByVal numeroFattura As Integer, ByRef paidToDate As Decimal, ByRef paidToDateFc As Decimal)
			FatturaVenditaDM.GetDatiPagamentoByNumero(numeroFattura, paidToDate, paidToDateFc)
		End Sub

	End Class

End Namespace
