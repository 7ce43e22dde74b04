' A dialog that collects a title, a user column type and a position, then builds a new grid column
' through ServiziColonna.CreaColonna if the given GridView has no column with that title. The
' caller passes the view to the constructor, shows the dialog, and reads getColonna once it closes
' with OK.
Imports PRINOFEN.Common.Core
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports PRINOFEN.Common.Servizi

Namespace UI.Csv
Friend Class frmAddColumn

    Private _vista As GridView
    Private _colonna As GridColumn

    Public Sub New(ByVal vista As GridView)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _vista = vista
    End Sub

    Private Sub frmAddColumn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InizializzaSpin()
        InizializzaTipo()
    End Sub

    Private Sub InizializzaTipo()
        ' The enum values themselves go into the list, so EditValue holds an EnTipoColonnaUtente
        ' and the DirectCast on confirmation succeeds.
        cboTipo.Properties.Items.Add(EnTipoColonnaUtente.Booleano)
        cboTipo.Properties.Items.Add(EnTipoColonnaUtente.Data)
        cboTipo.Properties.Items.Add(EnTipoColonnaUtente.Decimale)
        cboTipo.Properties.Items.Add(EnTipoColonnaUtente.Intero)
        cboTipo.Properties.Items.Add(EnTipoColonnaUtente.Testo)
    End Sub

    Private Sub InizializzaSpin()
        spinPosizione.Properties.MinValue = 0
        ' With 4 existing columns the position runs from 0 to 4 and starts at 4.
        spinPosizione.Properties.MaxValue = _vista.Columns.Count
        spinPosizione.Value = _vista.Columns.Count
    End Sub

    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        ' Closing leaves getColonna as Nothing.
        Me.Close()
    End Sub

    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        'Verifica se è stato compilato tutto
        If textTitolo.Text <> "" And cboTipo.EditValue.ToString <> "" Then
            'Verifica se la colonna non esiste già
            If _vista.Columns(textTitolo.Text.Replace(" ", "§")) Is Nothing Then
                ' The check above looks up the title with spaces turned into "§", so "Prezzo
                ' netto" is searched as "Prezzo§netto".
                _colonna = ServiziColonna.CreaColonna(textTitolo.Text, DirectCast(cboTipo.EditValue, EnTipoColonnaUtente), CInt(spinPosizione.Value))
                ' Only this path sets OK. Both error paths keep the dialog open.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MessageBox.Show("Impossibile aggiungere la colonna, nome già esistente.", "Errore inserimento", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Per poter continuare è necessario completare tutti i campi.", "Errore inserimento", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Public ReadOnly Property getColonna() As GridColumn
        Get
            ' Stays Nothing unless a valid confirmation created the column.
            Return _colonna
        End Get
    End Property

    Private Sub cboTipo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTipo.SelectedIndexChanged

    End Sub
End Class
End Namespace
