Imports PRINOFEN.Common.AppFX.Utils

''' <summary>
''' Sends a file to the add-on's FTP server (My.Settings: FtpServer, FtpUtente, FtpPassword), into its root folder.
''' </summary>
Friend Class ServiziFtp

    Public Shared Sub UploadFile(filePath As String)
        FtpUtils.UploadFile(My.Settings.FtpServer, My.Settings.FtpUtente, My.Settings.FtpPassword, filePath, "/" & IO.Path.GetFileName(filePath), 0)
    End Sub

End Class
