Namespace UI.Client
''' <summary>
''' Opens an electronic invoice (XML or signed .p7m) in the document viewer control.
''' </summary>
Public Class frmVisualizzatoreDocElettronici
    Inherits DevExpress.XtraEditors.XtraForm

    Friend txtFile As New TextBox With {.Dock = DockStyle.Top}
    Friend WithEvents btnApri As New DevExpress.XtraEditors.SimpleButton With {.Text = "Visualizza", .Dock = DockStyle.Top}
    Friend pnlDocumento As New Panel With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = "Visualizzatore documenti elettronici"
        Me.ClientSize = New Size(900, 600)
        ' The panel is added first so that it fills whatever the top-docked label, textbox and
        ' button leave free.
        Me.Controls.Add(pnlDocumento)
        Me.Controls.Add(btnApri)
        Me.Controls.Add(txtFile)
        Me.Controls.Add(New Label With {.Text = "File della fattura elettronica", .Dock = DockStyle.Top})
    End Sub

    Private Sub btnApri_Click(sender As Object, e As EventArgs) Handles btnApri.Click
        ' ToList takes a snapshot because disposing a control removes it from
        ' pnlDocumento.Controls, which would change the collection during the loop.
        For Each c As Control In pnlDocumento.Controls.Cast(Of Control).ToList()
            c.Dispose()
        Next
        ' Each click builds a new viewer for the trimmed path, always as an electronic invoice.
        Dim usc As New UscVisualizzaDocumentoElettronico(txtFile.Text.Trim(), Servizi.ServiziVisualizzatoreDocumentiElettronici.EnTipoDocumento.Fattura_Elettronica, String.Empty)
        usc.Dock = DockStyle.Fill
        pnlDocumento.Controls.Add(usc)
    End Sub

End Class
End Namespace
