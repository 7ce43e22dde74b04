' Image viewer settings holding the path of an external editor, empty by default.
Namespace Core
    Public Class ParametriVisualizzatoreImmagini
        Public Property PercorsoEditorEsterno As String = String.Empty
    End Class
End Namespace
