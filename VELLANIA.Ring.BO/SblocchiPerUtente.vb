''' <summary>
''' A temporary unlock granted to one user: a journal-entry series, or the declaration-of-intent
''' check of one partner.
''' </summary>
Public Class SblocchiPerUtente
    Public Property IdUtente As Integer
    Public Property IdSerieSbloccoPrimaNota As Integer?
    Public Property CodiceBpDichiarazioneIntento As String = ""
End Class
