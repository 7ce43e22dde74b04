Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziFormattedSearch


        ''' <returns>
        ''' -1 se non esiste nessuna formattazione condizionale per quella colonna;
        ''' -2 se c'è una formattazione condizionale per quella colonna ma non per quella riga specifica.
        ''' 0..N in tutti gli altri casi
        ''' </returns>
        Public Shared Function GetIndex(ByVal formType As String, ByVal itemID As String, ByVal columnID As String) As Integer
            Return FormattedSearchDM.GetIndex(formType, itemID, columnID)
        End Function

    End Class
End Namespace
