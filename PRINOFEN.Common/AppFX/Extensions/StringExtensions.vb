Imports System.Runtime.CompilerServices

Namespace AppFX.Extensions

    ''' <summary>
    ''' Extensions of String.
    ''' </summary>
    Public Module StringExtensions

        ''' <summary>
        ''' The text with each character a file name cannot hold on this system (Path.GetInvalidFileNameChars) replaced by
        ''' replacement. Example: "Fattura 1/2" with "_" gives "Fattura 1_2".
        ''' </summary>
        <Extension()>
        Public Function ReplaceInvalidFileNameCharacters(value As String, replacement As String) As String
            Dim invalidi = IO.Path.GetInvalidFileNameChars()
            Dim risultato As New Text.StringBuilder()
            For Each c As Char In value
                If invalidi.Contains(c) Then
                    risultato.Append(replacement)
                Else
                    risultato.Append(c)
                End If
            Next
            Return risultato.ToString()
        End Function

    End Module

End Namespace
