' Provides the shared part of layout services. Derived classes supply storage for deleting,
' loading, updating, saving and default handling. This base checks a layout before it is stored
' and toggles its visibility. Valida checks the header fields, then calls ValidaLayoutFigli for
' the children, and leaves the reason for the first failure in a protected field.
' InvertiVisibilita changes the layout in memory and then passes it to the derived Aggiorna to
' persist it.
Imports PRINOFEN.Common.Core
Imports PRINOFEN.Common.Core.Layout

Namespace Servizi

    Public MustInherit Class ServiziLayoutBase
        Implements IServiziLayout

        ''' <summary>
        ''' Holds the reason for the last failed check; Valida resets it at the start, so it is
        ''' empty after a successful run.
        ''' </summary>
        Protected _MessaggioValidazione As String

        Public MustOverride Sub Elimina(lay As Core.Layout) Implements IServiziLayout.Elimina

        Public MustOverride Function GetByFormID(formID As String, codUte As String) As IList(Of Core.Layout) Implements IServiziLayout.GetByFormID

        Public MustOverride Sub Aggiorna(lay As Core.Layout) Implements IServiziLayout.Aggiorna

        Public MustOverride Sub Salva(lay As Core.Layout) Implements IServiziLayout.Salva

        Public MustOverride Sub SetDefault(codUtente As String, ByRef lay As Core.Layout) Implements IServiziLayout.SetDefault

        Public MustOverride Function GetDefault(codUtente As String, idForm As String, idControllo1 As String) As Core.Layout Implements IServiziLayout.GetDefault



        ''' <summary>
        ''' Checks run in a fixed order and stop at the first failure, so only one message is kept;
        ''' a layout missing both the form id and the description reports only the form id.
        ''' </summary>
        Protected Function Valida(e As Core.Layout) As Boolean

            _MessaggioValidazione = ""

            If e.IDControllo1.Length = 0 Then
                _MessaggioValidazione = "Nessun id impostato per il controllo 1."
                Return False
            End If

            If e.IDForm.Length = 0 Then
                _MessaggioValidazione = "Nessun id impostato per la form."
                Return False
            End If
            If e.Descrizione.Length = 0 Then
                _MessaggioValidazione = "Nessuna descrizine Presente per il Layout."
                Return False
            End If

            ' None is rejected, so the saved layout must be set to a specific visibility.
            If e.Visibilita = Core.Layout.enVisibilita.None Then
                _MessaggioValidazione = "Nessuna visibilità impostata."
                Return False
            End If

            If Not ValidaLayoutFigli(e) Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Each child must have a control id and a non-empty layout; a layout with no children
        ''' passes.
        ''' </summary>
        Protected Function ValidaLayoutFigli(e As Layout) As Boolean

            For Each f As LayoutFiglio In e.Figli
                If f.IdControllo.Length = 0 Then
                    _MessaggioValidazione = "Nessun id impostato per il controllo figlio 1."
                    Return False
                End If
                If f.Layout1.Length <= 0 Then
                    _MessaggioValidazione = "Nessun layout impostato."
                    Return False
                End If
            Next
            Return True
        End Function

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Only Privata becomes Pubblica; every other value, including Pubblica and None, becomes
        ''' Privata before the change is saved through Aggiorna.
        ''' </summary>
        Public Sub InvertiVisibilita(ByRef lay As Layout) Implements IServiziLayout.InvertiVisibilita
            If lay.Visibilita = Core.Layout.enVisibilita.Privata Then
                lay.Visibilita = Core.Layout.enVisibilita.Pubblica
            Else
                lay.Visibilita = Core.Layout.enVisibilita.Privata
            End If
            Me.Aggiorna(lay)
        End Sub

    End Class


End Namespace
