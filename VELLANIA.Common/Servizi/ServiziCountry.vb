Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziCountry

        Public Shared Function GetAll() As IList(Of Country)
            Return CountryDM.GetAll
        End Function

    End Class
End Namespace
