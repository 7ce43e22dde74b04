' Subclass of ValoreStoricoCampo with no members of its own.
Namespace Core
    Public Class ValoreStoricoCampoSconosciuto
        Inherits Data.Access.ValoreStoricoCampo

    End Class
End Namespace
