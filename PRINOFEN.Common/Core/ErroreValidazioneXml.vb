' One XML validation message with line, position, text and severity. The -1 and None defaults mark
' fields not yet filled in.
Namespace Core
    Public Class ErroreValidazioneXml
        Public Enum EnGravita
            None
            Avviso
            Errore
        End Enum

        Public Property Riga As Integer = -1
        Public Property Posizione As Integer = -1
        Public Property Messaggio As String = String.Empty
        Public Property Gravita As EnGravita = EnGravita.None
    End Class
End Namespace
