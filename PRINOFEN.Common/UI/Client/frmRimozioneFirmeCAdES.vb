Namespace UI.Client
''' <summary>
''' Takes the content out of CAdES signed files (one .p7m path a line), writing it beside each file.
''' </summary>
Public Class frmRimozioneFirmeCAdES
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Multiline lets the user paste several paths. Each line is read back through Lines when the
    ''' button is clicked.
    ''' </summary>
    Friend txtFiles As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True}
    Friend chkSovrascrivi As New CheckBox With {.Text = "Sovrascrivi i file già presenti", .Dock = DockStyle.Bottom}
    Friend WithEvents btnSbusta As New DevExpress.XtraEditors.SimpleButton With {.Text = "Rimuovi firme", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.Text = "Rimozione firme CAdES"
        Me.ClientSize = New Size(600, 300)
        ' WinForms docks the last added control first. The top label is added last, so it sits at
        ' the top edge, the button takes the bottom edge with the checkbox above it, and txtFiles,
        ' added first, fills what is left.
        Me.Controls.Add(txtFiles)
        Me.Controls.Add(chkSovrascrivi)
        Me.Controls.Add(btnSbusta)
        Me.Controls.Add(New Label With {.Text = "File firmati (.p7m), uno per riga", .Dock = DockStyle.Top})
    End Sub

    Private Sub btnSbusta_Click(sender As Object, e As EventArgs) Handles btnSbusta.Click
        Try
            ' Blank lines are dropped and the rest trimmed. A box holding only blank lines still
            ' passes an empty list to the service.
            Dim files = txtFiles.Lines.Where(Function(l) Not String.IsNullOrWhiteSpace(l)).Select(Function(l) l.Trim()).ToList()
            Servizi.ComunicazioniElettroniche.ServiziFirmaDigitale.SbustaFileCAdESsha256(files, chkSovrascrivi.Checked)
            ' This message appears only when the call returns without throwing. Any exception
            ' skips it and shows the error instead.
            MessageBox.Show("Firme rimosse.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
