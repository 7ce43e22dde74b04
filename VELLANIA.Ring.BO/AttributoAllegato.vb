''' <summary>
''' An attribute that classifies archived attachments.
''' </summary>
Public Class AttributoAllegato
    Public Property Codice As String = ""
    Public Property Descrizione As String = ""
End Class
