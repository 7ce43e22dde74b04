' Describes one user's authorization on a grid of a form and view, with per-column flags that a
' read-only property filters.
Namespace Core
    Public Class AutorizzazioneUtenteGriglia
        Public Property Id As Integer = -1
        Public Property CodiceUtente As String = String.Empty
        Public Property IdForm As String = String.Empty
        Public Property IdGriglia As String = String.Empty
        Public Property DescrizioneGriglia As String = String.Empty
        Public Property IdVista As String = String.Empty
        Public Property DescrizioneVista As String = String.Empty
        Public Property AttivaAutorizzazione As Boolean = False
        Public Property AutorizzazioniColonna As List(Of AutorizzazioneUtenteGrigliaColonna) = New List(Of AutorizzazioneUtenteGrigliaColonna)

        Public ReadOnly Property AutorizzazioniColonnaVisibiliModificabili As List(Of AutorizzazioneUtenteGrigliaColonna)
            Get
                ' Drops a column only when both locked flags are True, and keeps it if just one is
                ' locked. Each call builds a new list.
                Return AutorizzazioniColonna.
                    Where(Function(a) Not (a.ModificabileBloccato And a.VisibileBloccato)).
                    ToList()
            End Get
        End Property
    End Class
End Namespace
