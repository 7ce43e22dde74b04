''' <summary>
''' One entry of the change log: which table, who, when and what changed.
''' </summary>
Public Class RegistroModifica
    Public Property Archivio As String = ""
    Public Property CodiceUtente As String = ""
    Public Property Data As Date
    Public Property Ora As Date
    Public Property DescrizioneModifica As String = ""

    ''' <summary>
    ''' Data and Ora both take the given moment; the log stores its date and its hours and minutes.
    ''' </summary>
    Public Sub New(data As Date, codiceUtente As String, archivio As String)
        Me.Data = data
        Me.Ora = data
        Me.CodiceUtente = codiceUtente
        Me.Archivio = archivio
    End Sub
End Class
