' Builds and sends one HTML e-mail through an SMTP server by wrapping a MailMessage and an
' SmtpClient that live as long as the object. A constructor fixes the server: either the host with
' default credentials, or host, port, user name, password and optional SSL. Callers then set From,
' Subject and Body and add recipients and attachments in any order, call Send, and finally Dispose
' to release both the message and the client. Send needs From to have been set, because SmtpClient
' refuses a message without a sender.
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Mail

Namespace AppFX.Mail
    Public Class SmtpMail
        Implements IDisposable

#Region "Membri privati funzionali"
        ''' <summary>
        ''' Message filled in by the setters and Add methods; every constructor creates it with
        ''' IsBodyHtml True, so plain-text bodies are sent as HTML too.
        ''' </summary>
        Private _MailDoc As MailMessage = Nothing
        ''' <summary>
        ''' Configured only in the constructors; later calls cannot change host, port or
        ''' credentials.
        ''' </summary>
        Private _Client As SmtpClient = Nothing
#End Region

#Region "Costruttori"
        ''' <summary>
        ''' Leaves the port at SmtpClient's default. With useDefaultCredentials True the client
        ''' authenticates with the credentials of the current process instead of a user name and
        ''' password.
        ''' </summary>
        Public Sub New(ByVal host As String, ByVal useDefaultCredentials As Boolean)
            _MailDoc = New MailMessage()
            _MailDoc.IsBodyHtml = True

            _Client = New SmtpClient(host)
            _Client.UseDefaultCredentials = useDefaultCredentials
        End Sub

        ''' <summary>
        ''' Same as the full constructor with SSL turned off.
        ''' </summary>
        Public Sub New(ByVal host As String, ByVal userName As String, ByVal password As String, ByVal port As Integer)
            Me.New(host, userName, password, port, False)
        End Sub

        Public Sub New(ByVal host As String, ByVal userName As String, ByVal password As String, ByVal port As Integer, ByVal enableSsl As Boolean)
            _MailDoc = New MailMessage()
            _MailDoc.IsBodyHtml = True

            _Client = New SmtpClient(host)
            ' Explicit credentials are used, so default credentials are switched off before the
            ' NetworkCredential is assigned.
            _Client.UseDefaultCredentials = False
            _Client.Port = port
            _Client.Credentials = New NetworkCredential(userName, password)
            _Client.EnableSsl = enableSsl
        End Sub
#End Region

#Region "Metodi e Property pubbliche"

        Public WriteOnly Property Subject() As String
            Set(ByVal value As String)
                _MailDoc.Subject = value
            End Set
        End Property

        Public WriteOnly Property From() As String
            Set(ByVal value As String)
                ' MailAddress parses the text immediately, so a malformed sender throws here
                ' rather than at Send.
                _MailDoc.From = New MailAddress(value)
            End Set
        End Property

        Public Sub AddRecipient(ByVal recipient As String)
            ' MailAddressCollection.Add also accepts several comma-separated addresses in one
            ' string.
            _MailDoc.To.Add(recipient)
        End Sub

        Public Sub AddCCRecipient(ByVal ccRecipient As String)
            _MailDoc.CC.Add(ccRecipient)
        End Sub

        Public Sub AddBccRecipient(ByVal bccRecipient As String)
            _MailDoc.Bcc.Add(bccRecipient)
        End Sub

        Public Sub AddAttachment(ByVal fileName As String)
            ' The file is opened by the Attachment, so it must exist now and stays in use until
            ' the message is disposed.
            Dim at As New Attachment(fileName)
            _MailDoc.Attachments.Add(at)
        End Sub

        Public Sub AddAttachment(ByVal attachmentContent() As Byte, ByVal attachmentName As String)
            ' The stream is not closed here; it belongs to the attachment and is released when the
            ' message is disposed.
            Dim ms As New MemoryStream(attachmentContent)
            Dim at As New Attachment(ms, attachmentName)
            _MailDoc.Attachments.Add(at)
        End Sub

        Public Property Body() As String
            Get
                Return _MailDoc.Body
            End Get
            Set(ByVal value As String)
                _MailDoc.Body = value
            End Set
        End Property

        Public Sub Send()
            Try
                ' Mono guesses the transfer encoding from the body's, which a message without a body lacks.
                If _MailDoc.Body Is Nothing Then _MailDoc.Body = ""
                _Client.Send(_MailDoc)
            Catch ex As Exception
                ' Any failure, including a missing sender or an unreachable host, surfaces as
                ' ApplicationException; its message is the full text of the original exception,
                ' which is kept as InnerException.
                Throw New ApplicationException(ex.ToString, ex)
            End Try
        End Sub
#End Region

#Region "Metodi privati della classe"

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean = False ' Per rilevare chiamate ridondanti

        ' IDisposable
        Protected Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Disposing the message also disposes its attachments and their streams.
                    _MailDoc.Dispose()
                    _Client.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region

    End Class
End Namespace
