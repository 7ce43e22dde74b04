' Note subclass that adds no members, so it carries only the base note data.
Namespace Core.Note
    Public Class NotaSconosciuta(Of TCategoria As Structure)
        Inherits Nota(Of TCategoria)

    End Class
End Namespace
