Imports System.Net
Imports FluentFTP

Namespace AppFX.Utils
Public Class FtpUtils

    ''' <summary>
    ''' An existing remote file is overwritten, and the remote folder is not created, so it must
    ''' already exist.
    ''' </summary>
    Public Shared Sub UploadFile(ByVal host As String, ByVal userName As String, ByVal password As String, ByVal localPath As String, ByVal remotePath As String, ByVal retryAttempts As Integer)

        Using client As FtpClient = New FtpClient(host)

            client.Credentials = New NetworkCredential(userName, password)

            client.Connect()

            ' Only with attempts above zero is the upload verified and retried on failure;
            ' otherwise it is not verified. A failed upload, or one still failing verification
            ' after the retries, throws.
            Dim stato As FtpStatus
            If retryAttempts > 0 Then
                client.RetryAttempts = retryAttempts
                stato = client.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite, False, FtpVerify.Retry)
            Else
                stato = client.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite, False)
            End If
            If stato = FtpStatus.Failed Then
                Throw New FtpException("Upload del file " & localPath & " non riuscito")
            End If


            client.Disconnect()

        End Using

    End Sub

End Class
End Namespace
