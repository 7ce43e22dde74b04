Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziBranches

        ''' <summary>
        ''' Returns the BusinessPlaces collection from BranchesDM without further processing.
        ''' </summary>
        Public Shared Function GetAll() As SAPbobsCOM.BusinessPlaces
            Return BranchesDM.GetAll
        End Function


    End Class
End Namespace
