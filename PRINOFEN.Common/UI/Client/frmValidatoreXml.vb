Namespace UI.Client
''' <summary>
''' Checks an XML file against one or more XSD schemas (one path a line) and lists the warnings and errors found.
''' </summary>
Public Class frmValidatoreXml
    Inherits DevExpress.XtraEditors.XtraForm

    Friend txtXml As New TextBox With {.Dock = DockStyle.Top}
    Friend txtXsd As New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .Height = 60}
    Friend WithEvents btnValida As New DevExpress.XtraEditors.SimpleButton With {.Text = "Valida", .Dock = DockStyle.Top}
    Friend lstErrori As New ListBox With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' Docking works from the last added control back to the first. So the "File XML" label added
    ''' last is placed topmost, then txtXml, the schema label, txtXsd and btnValida. lstErrori,
    ''' added first, fills the remaining space.
    ''' </summary>
    Public Sub New()
        Me.Text = "Validatore XML"
        Me.ClientSize = New Size(640, 400)
        Me.Controls.Add(lstErrori)
        Me.Controls.Add(btnValida)
        Me.Controls.Add(txtXsd)
        Me.Controls.Add(New Label With {.Text = "Schemi XSD (uno per riga)", .Dock = DockStyle.Top})
        Me.Controls.Add(txtXml)
        Me.Controls.Add(New Label With {.Text = "File XML", .Dock = DockStyle.Top})
    End Sub

    Private Sub btnValida_Click(sender As Object, e As EventArgs) Handles btnValida.Click
        ' The list is cleared on every click, so it only ever shows the result of the current run.
        lstErrori.Items.Clear()
        Try
            ' Blank schema lines are skipped and each path is trimmed before it reaches ValidaXml.
            Dim schemi = txtXsd.Lines.Where(Function(l) Not String.IsNullOrWhiteSpace(l)).Select(Function(l) l.Trim()).ToList()
            Dim errori = New Servizi.ServiziValidatoreXml().ValidaXml(txtXml.Text.Trim(), schemi)
            ' An empty result collection is the only case reported as a valid file.
            If errori.Any() Then
                For Each errore In errori
                    ' Each finding becomes one line with its severity, line, position and message.
                    lstErrori.Items.Add(String.Format("{0} riga {1}, posizione {2}: {3}", errore.Gravita, errore.Riga, errore.Posizione, errore.Messaggio))
                Next
            Else
                lstErrori.Items.Add("Il file è valido.")
            End If
        Catch ex As Exception
            ' Exceptions, such as an unreadable file, are listed in the same box instead of in a
            ' dialog.
            lstErrori.Items.Add(ex.Message)
        End Try
    End Sub

End Class
End Namespace
