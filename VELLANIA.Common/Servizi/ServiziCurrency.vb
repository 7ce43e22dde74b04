Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziCurrency

        Public Shared Function GetAll() As SAPbobsCOM.Currencies
            Return CurrencyDM.GetAll
        End Function

        ''' <summary>
        ''' Looks up the currency by ISO code and returns its Code. If GetByCodiceIso returns
        ''' Nothing, reading .Code throws a NullReferenceException.
        ''' </summary>
        Private Shared Function GetCurrencyCodeByCodiceIso(ByVal codiceIso As String) As String
            Return CurrencyDM.GetByCodiceIso(codiceIso).Code
        End Function

        ''' <summary>
        ''' Converts the ISO code to the currency's Code, then sets the rate for the given date
        ''' through the SBObob bridge object. The update flag is passed straight to SetCurrencyRate.
        ''' </summary>
        Public Shared Sub SetCurrencyRateByCodiceIso(ByVal codiceIso As String, ByVal data As DateTime, ByVal value As Double, ByVal update As Boolean)
            Dim bridge As SAPbobsCOM.SBObob
            bridge = CType(AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge), SAPbobsCOM.SBObob)
            Try
                bridge.SetCurrencyRate(GetCurrencyCodeByCodiceIso(codiceIso), data, value, update)
            Finally
                Global.PRINOFEN.Common.AppFX.Utils.ComUtils.Release(bridge)
            End Try
        End Sub

    End Class
End Namespace
