' Opens Btrieve files by creating an object of the requested type, pointing it at a file under a
' shared directory, and registering it in BtrieveFilePool once the open succeeds. Initialize sets
' that directory and, when it changes, moves every registered file there. Files opened before
' Initialize use the bare file name and are repointed later. BuildClientId builds a 16-byte client
' identifier from the current managed thread id.
Namespace Data.Pervasive
Public Class BtrieveHelper

    Public Shared ReadOnly Property PercorsoFileKey() As String
        Get
            Return _PercorsoFileKey
        End Get
    End Property
    Private Shared _PercorsoFileKey As String = ""

    Public Shared Sub Initialize(ByVal percorsoFileKey As String)
        ' Reinitialising with the same path does nothing. An empty or whitespace current path
        ' always triggers a change, even when the new path is empty too.
        If (String.IsNullOrWhiteSpace(_PercorsoFileKey) OrElse Not _PercorsoFileKey.Equals(percorsoFileKey)) Then
            _PercorsoFileKey = percorsoFileKey
            BtrieveFilePool.ChangeDirectory(percorsoFileKey)
        End If
    End Sub

    Public Shared Function OpenFile(Of T As New)(ByVal nomeFileKey As String,
                                                 ByVal openMode As Integer) As T
        Return _OpenFile(Of T)(nomeFileKey, openMode, Nothing)
    End Function

    Public Shared Function OpenFile(Of T As New)(ByVal nomeFileKey As String,
                                                 ByVal openMode As Integer,
                                                 ByVal clientId() As Byte) As T
        If (clientId Is Nothing) Then Throw New ArgumentNullException("clientId")
        Return _OpenFile(Of T)(nomeFileKey, openMode, clientId)
    End Function

    Private Shared Function _OpenFile(Of T As New)(ByVal nomeFileKey As String,
                                                   ByVal openMode As Integer,
                                                   ByVal clientId() As Byte) As T
        ' T is used late-bound through Object, so it must expose DataPath and btrOpen; a missing
        ' member fails only at run time.
        Dim file As Object = New T
        file.DataPath = IO.Path.Combine(_PercorsoFileKey, nomeFileKey)
        Dim res As Integer
        If (clientId Is Nothing) Then
            res = file.btrOpen(openMode)
        Else
            res = file.btrOpen(openMode, clientId)
        End If
        ' Only a zero status registers the file; on any other status the object is neither pooled
        ' nor closed.
        If (res = 0) Then
            BtrieveFilePool.AddFile(file, openMode, clientId)
            Return file
        Else
            Throw New ApplicationException("Errore Btrieve Open. Stato:" & res)
        End If
    End Function

    Public Shared Sub CloseAllFiles()
        BtrieveFilePool.CloseAllFiles()
    End Sub

    Public Shared Function BuildClientId() As Byte()
        'Calcola identificatore di client 
        Dim dID As Short = Threading.Thread.CurrentThread.ManagedThreadId Mod Short.MaxValue
        'Inizializza ClientID
        Dim clientID(15) As Byte
        ' Bytes 0 to 11 stay zero; bytes 12 and 13 hold the character codes of W and S.
        clientID(12) = AscW("W")
        clientID(13) = AscW("S")
        ' Bytes 14 and 15 hold the id as high byte then low byte. For 300, byte 15 = 44 and byte
        ' 14 = (300 - 44) / 256 = 1.
        clientID(15) = dID Mod 256
        clientID(14) = (dID - clientID(15)) / 256
        Return clientID
    End Function
End Class
End Namespace
