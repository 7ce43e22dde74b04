Namespace UI.Note
''' <summary>
''' Lists the note templates of one object type; with selection on, OK hands back the chosen template in
''' NotaSelezionata.
''' </summary>
Public Class frmModelliNota(Of TOggetto As Structure)
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly _SrvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto)
    Private ReadOnly _TipoOggetto As TOggetto
    Private ReadOnly _SrvLingua As Servizi.ServiziLinguaBase
    Friend WithEvents lstModelli As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Testo"}
    Friend WithEvents btnSeleziona As New DevExpress.XtraEditors.SimpleButton With {.Text = "Seleziona", .Dock = DockStyle.Bottom}

    Public Sub New(srvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto), tipoOggetto As TOggetto, srvLingua As Servizi.ServiziLinguaBase, selezione As Boolean)
        _SrvModelliNota = srvModelliNota
        _TipoOggetto = tipoOggetto
        _SrvLingua = srvLingua
        Me.Text = "Modelli nota"
        Me.StartPosition = FormStartPosition.CenterParent
        btnSeleziona.Visible = selezione
        Me.Controls.Add(lstModelli)
        Me.Controls.Add(btnSeleziona)
    End Sub

    ''' <summary>
    ''' The template chosen with Seleziona (or a double click); Nothing until then.
    ''' </summary>
    Public Property NotaSelezionata As Core.Note.ModelloNota(Of TOggetto)

    Private Sub frmModelliNota_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lstModelli.DataSource = _SrvModelliNota.GetByTipoOggetto(_TipoOggetto)
    End Sub

    Private Sub Seleziona() Handles btnSeleziona.Click, lstModelli.DoubleClick
        If btnSeleziona.Visible AndAlso lstModelli.SelectedItem IsNot Nothing Then
            NotaSelezionata = CType(lstModelli.SelectedItem, Core.Note.ModelloNota(Of TOggetto))
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class
End Namespace
