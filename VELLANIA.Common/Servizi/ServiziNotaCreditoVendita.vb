Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziNotaCreditoVendita

        ''' <summary>
        ''' The results come back through the two ByRef arguments, which NotaCreditoVenditaDM fills.
        ''' The method itself returns no value.
        ''' </summary>
        Public Shared Sub GetDatiPagamentoByNumero(ByVal numeroFattura As Integer, ByRef paidToDate As Decimal, ByRef paidToDateFc As Decimal)
            NotaCreditoVenditaDM.GetDatiPagamentoByNumero(numeroFattura, paidToDate, paidToDateFc)
        End Sub

    End Class
End Namespace
