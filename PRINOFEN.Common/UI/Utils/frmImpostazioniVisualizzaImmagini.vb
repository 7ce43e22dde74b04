' A settings form for an image viewer. On load it fetches the parameters from the service and
' binds them to the controls through the binding source, so edits change that object directly.
' Save passes the same object back to the service and closes the form. Cancel closes the form
' without saving.
Imports DevExpress.XtraEditors

Namespace UI.Utils
Friend Class frmImpostazioniVisualizzaImmagini

    Private Parametri As Core.ParametriVisualizzatoreImmagini

    Private Sub PercorsoEditorEsternoTextEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles btePercorsoEditor.ButtonClick
        OpenFileDialog1.ShowDialog()
        ' The text is left unchanged while the dialog's file name is empty.
        If OpenFileDialog1.FileName.Length > 0 Then
            btePercorsoEditor.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub frmImpostazioniVisualizzaImmagini_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CaricaParametri()
    End Sub

    Private Sub CaricaParametri()
        Try
            Parametri = Servizi.ServiziParametriVisualizzatoreImmagini.Carica
            ' An "unknown" result is replaced by a new default instance, so the form edits and
            ' later saves that instance instead.
            If TypeOf Parametri Is Core.ParametriVisualizzatoreImmaginiSconosciuti Then
                Parametri = New Core.ParametriVisualizzatoreImmagini
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' This runs even after a load error.
        bdsParametri.DataSource = Parametri
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnSalva_Click(sender As Object, e As EventArgs) Handles btnSalva.Click
        Try
            Servizi.ServiziParametriVisualizzatoreImmagini.Salva(Parametri)
            Me.Close()
            Me.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
