' Keeps a shared registry of the Btrieve files opened through the helper, so they can be moved to
' a new directory or closed together. Entries are added after a successful open. ChangeDirectory
' closes, repoints and reopens each one in list order with its stored open mode. CloseAllFiles
' closes them and empties the registry. The file objects are late-bound, so they must expose
' btrOpen, btrClose, Directory and DataPath.
Imports System.Runtime.InteropServices

Namespace Data.Pervasive
Friend Class BtrieveFilePool

    ''' <summary>
    ''' Shared across the process with no locking; entries stay until CloseAllFiles clears the list.
    ''' </summary>
    Private Shared FileList As New List(Of BtrieveFile)

    Public Shared Sub AddFile(ByVal file As Object, ByVal openMode As Integer, ByVal clientId() As Byte)
        FileList.Add(New BtrieveFile(file, openMode, clientId))
    End Sub

    Public Shared Sub ChangeDirectory(ByVal directory As String)
        ' A failed close or reopen throws at once, so the files after it in the list stay on their
        ' old path.
        For Each f In FileList
            'Close File
            HandleBtrieveStatus(f.File.btrClose(), "closing")
            'Change DataPath (Backslash at end char must be present)
            f.File.Directory = directory
            ' Keeps only the file name from the old path and appends it to the new directory. For
            ' example, directory "C:\Dati\" and DataPath "C:\Old\A.BTR" give "C:\Dati\A.BTR". A
            ' DataPath without a backslash makes LastIndexOf return -1, and Substring then throws.
            f.File.DataPath = directory.TrimEnd("\"c) & f.File.DataPath.Substring(f.File.DataPath.LastIndexOf("\"))
            'Reopen File
            HandleBtrieveStatus(f.File.btrOpen(f.OpenMode), "opening")
        Next
    End Sub

    Public Shared Sub CloseAllFiles()
        For Each f In FileList
            ' Return statuses are not checked here, so a failed close does not stop the loop and
            ' the list is cleared regardless.
            f.File.btrClose()
        Next
        FileList.Clear()
    End Sub

    Private Shared Sub HandleBtrieveStatus(ByVal ret As Object, ByVal operation As String)
        ' A status counts only when it comes back as a boxed Short. Nothing or any other type,
        ' even a zero Integer, is reported as an invalid status code.
        If ret IsNot Nothing AndAlso TypeOf ret Is Short Then
            Dim status = CShort(ret)
            If status <> 0 Then
                Throw New ApplicationException("PRINOFEN.Common.Data.Pervasive.BtrieveFilePool" & Environment.NewLine &
                                               "Error while " & operation &
                                               " file (Btrieve return status code = '" & status & "')")
            End If
        Else
            Throw New ApplicationException("PRINOFEN.Common.Data.Pervasive.BtrieveFilePool" & Environment.NewLine &
                                           "Error while " & operation &
                                           " file (Btrieve return status code is not valid)")
        End If
    End Sub

    Private Class BtrieveFile
        Public Sub New(ByVal file As Object, ByVal openMode As Integer, ByVal clientID() As Byte)
            Me._File = file
            Me._OpenMode = openMode
            Me._ClientId = clientID
        End Sub

        Private _File As Object
        Public Property File() As Object
            Get
                Return Me._File
            End Get
            Set(value As Object)
                Me._File = value
            End Set
        End Property

        Private _OpenMode As Integer
        Public Property OpenMode() As Integer
            Get
                Return Me._OpenMode
            End Get
            Set(value As Integer)
                Me._OpenMode = value
            End Set
        End Property

        Private _ClientId() As Byte
        Public Property ClientId() As Byte()
            Get
                Return Me._ClientId
            End Get
            Set(value As Byte())
                Me._ClientId = value
            End Set
        End Property
    End Class
End Class
End Namespace
