Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziInstallmentLayout

        ''' <summary>
        ''' Returns the InstallmentLayout rows that InstallmentLayoutDM yields for the given payment
        ''' method code, with no sorting or checks.
        ''' </summary>
        Public Shared Function GetByPaymentMethod(ByVal paymentMethodCode As Integer) As IList(Of InstallmentLayout)
            Return InstallmentLayoutDM.GetByPaymentMethod(paymentMethodCode)
        End Function

    End Class
End Namespace
