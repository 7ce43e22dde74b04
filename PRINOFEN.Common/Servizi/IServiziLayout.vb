Imports PRINOFEN.Common.Core

Namespace Servizi
''' <summary>
''' SetDefault and InvertiVisibilita take the layout ByRef, so an implementation may replace the
''' caller's instance rather than only change it. GetDefault with an empty IDControllo1 returns the
''' form's default. Salva is for new layouts and Aggiorna for ones already saved.
''' </summary>
Public Interface IServiziLayout
    ''' <summary>
    ''' Update delle informazioni su un Layout appena modificato, salva la sua stringa
    ''' </summary>
    Sub Aggiorna(lay As Layout)

    ''' <summary>
    ''' Salvataggio di un nuovo Layout
    ''' </summary>
    Sub Salva(lay As Layout)

    ''' <summary>
    ''' Elimina un Layout
    ''' </summary>
    Sub Elimina(lay As Layout)

    ''' <summary>
    ''' SetDefault di uno dei Layout presenti sul database:
    ''' 1. Cerca tra questi quello impostato come Default dal relativo utente
    ''' 2. Qualora non esista un Default specifico per l'utente, si cerca quello globale
    ''' </summary>
    ''' <param name="codUtente">Codice Utente</param>
    ''' <param name="lay">Layout di default restituito</param>
    Sub SetDefault(codUtente As String, ByRef lay As Layout)


    ''' <summary>
    ''' Inverte le proprietà Visibile con Nascosto e Nascosto con Visibile
    ''' </summary>
    Sub InvertiVisibilita(ByRef lay As Layout)

    ''' <summary>
    ''' Restituisce la lista di layout di un Form
    ''' </summary>
    Function GetByFormID(formID As String, CodUte As String) As IList(Of Layout)

    ''' <summary>
    ''' Restituisce il Default di un Controllo(N.B se il parametro IDControllo è vuoto cerca il Default del Form)
    ''' </summary>
    ''' <param name="formID">ID del Form</param>
    ''' <param name="IDControllo1">"" solo per i Form che hanno controlli a configurazione fissa</param>
    Function GetDefault(CodUte As String, formID As String, IDControllo1 As String) As Layout

End Interface
End Namespace
