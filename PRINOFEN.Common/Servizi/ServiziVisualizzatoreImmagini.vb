' Builds an alternate drawing path by placing the file name after the last backslash into another
' folder.
Namespace Servizi

    Public Class ServiziVisualizzatoreImmagini
        Public Sub New()
        End Sub

        Public Shared Function GetPathDisegnoAlternativo(PathDisegno As String, CartellaAlternativo As String) As String
            Return CartellaAlternativo.TrimEnd("\"c).Trim & "\" & PathDisegno.Substring(PathDisegno.LastIndexOf("\") + 1).Trim
        End Function

    End Class

End Namespace
