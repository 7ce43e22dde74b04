' Wraps an SAP Messages business object, created in the constructor, to build and send one e-mail.
' The expected sequence is: set Subject and Body, add recipients and attachments, call Send, then
' Dispose to release the COM object. Subject and Body write straight into the message and cannot
' be read back. AttachmentsFolder must name an existing folder before AddAttachment is called.
Imports PRINOFEN.Common.AppFX.Utils
Imports System.IO

Namespace Mail
Public NotInheritable Class B1MailMessage
    Implements IDisposable

    Private _Message As SAPbobsCOM.Messages
    Private _AttachmentsFolder As String

    Property AttachmentsFolder As String
        Get
            Return _AttachmentsFolder
        End Get
        Set(value As String)
            _AttachmentsFolder = value
        End Set
    End Property

    WriteOnly Property Subject As String
        Set(value As String)
            _Message.Subject = value
        End Set
    End Property

    Sub AddRecipient(address As String)

        _Message.Recipients.Add()
        ' Add appends a line, so the cursor is moved to the last index before its fields are set.
        ' The address also serves as the display name, and only e-mail delivery is requested, not
        ' internal delivery.
        _Message.Recipients.SetCurrentLine(_Message.Recipients.Count - 1)
        _Message.Recipients.UserType = SAPbobsCOM.BoMsgRcpTypes.rt_RandomUser
        _Message.Recipients.SendInternal = SAPbobsCOM.BoYesNoEnum.tNO
        _Message.Recipients.SendEmail = SAPbobsCOM.BoYesNoEnum.tYES
        _Message.Recipients.EmailAddress = address
        _Message.Recipients.NameTo = address

    End Sub

    Sub AddAttachment(fileName As String)

        If Not Directory.Exists(_AttachmentsFolder) Then
            Throw New ApplicationException(String.Format("Cartella allegati non impostata o inesistente ({0})", _AttachmentsFolder))
        End If

        ' The folder and file name are joined without a separator, so AttachmentsFolder must end
        ' with one. A file with the same name already in that folder is deleted before the
        ' attachment is registered under the full given path.
        If File.Exists(_AttachmentsFolder & Path.GetFileName(fileName)) Then
            File.Delete(_AttachmentsFolder & Path.GetFileName(fileName))
        End If

        _Message.Attachments.Add()
        _Message.Attachments.Item(_Message.Attachments.Count - 1).FileName = fileName

    End Sub

    WriteOnly Property Body As String
        Set(value As String)
            _Message.MessageText = value
        End Set
    End Property

    Sub Send()

        ' Add returns 0 on success. Any other result throws, with the company's last error code
        ' and description in the message.
        If _Message.Add <> 0 Then
            Throw New ApplicationException("Errore nel metodo " & Reflection.MethodBase.GetCurrentMethod.Name & ": " & AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        End If

    End Sub

#Region "Dispose Pattern"

    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Sub Dispose(disposing As Boolean)
        ' The message is released only on the first Dispose(True); later calls only set the flag
        ' again.
        If Not Me.disposedValue Then
            If disposing Then
                ComUtils.Release(_Message)
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub New()
        _Message = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oMessages)
    End Sub

End Class
End Namespace
