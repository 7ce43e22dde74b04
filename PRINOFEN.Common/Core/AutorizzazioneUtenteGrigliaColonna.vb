' Per-column authorization entry. Visible and editable default to True, and the two *Bloccato
' flags default to False.
Namespace Core
    Public Class AutorizzazioneUtenteGrigliaColonna
        Public Property NomeColonna As String = String.Empty
        Public Property DescrizioneColonna As String = String.Empty
        Public Property Visibile As Boolean = True
        Public Property Modificabile As Boolean = True
        Public Property ModificabileBloccato As Boolean = False
        Public Property VisibileBloccato As Boolean = False
    End Class
End Namespace
