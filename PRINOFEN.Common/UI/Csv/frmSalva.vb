' Asks the user for a name and exposes it through getFileName.
Namespace UI.Csv
Friend Class frmSalva

    Private _nomeFile As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property getFileName() As String
        Get
            Return _nomeFile
        End Get
    End Property

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        _nomeFile = textNome.Text
        ' An empty name keeps the dialog open without setting DialogResult; setting DialogResult
        ' to OK closes the dialog.
        If _nomeFile = "" Then
            MessageBox.Show("Nessun nome inserito", "Impossibile salvare", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub

End Class
End Namespace
