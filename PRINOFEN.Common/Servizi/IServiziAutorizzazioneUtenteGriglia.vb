' Contract for AutorizzazioneUtenteGriglia records: fetch a user's list for a form, save one, and
' query a per-user flag.
Imports PRINOFEN.Common.Core

Namespace Servizi
Public Interface IServiziAutorizzazioneUtenteGriglia
    Function GetByForm(codUtente As String, idForm As String) As IList(Of AutorizzazioneUtenteGriglia)
    Sub Salva(aut As AutorizzazioneUtenteGriglia)
    Function IsColonneNonModificabiliSeNessunaAutorizzazione(codUte As String) As Boolean
End Interface
End Namespace
