Namespace UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTraduzioniCampo
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTraduzioniCampo))
        Me.grdMain = New DevExpress.XtraGrid.GridControl()
        Me.bdsTraduzione = New System.Windows.Forms.BindingSource(Me.components)
        Me.gvMain = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colCodiceLingua = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.riLingua = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.colTraduzione = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.riMemoEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAnnulla = New DevExpress.XtraEditors.SimpleButton()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        CType(Me.grdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsTraduzione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riLingua, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riMemoEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdMain
        '
        Me.grdMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdMain.DataSource = Me.bdsTraduzione
        Me.grdMain.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.First.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.Last.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.Next.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.Prev.Visible = False
        Me.grdMain.EmbeddedNavigator.Buttons.PrevPage.Visible = False
        Me.grdMain.EmbeddedNavigator.TextLocation = DevExpress.XtraEditors.NavigatorButtonsTextLocation.None
        Me.grdMain.Location = New System.Drawing.Point(0, 0)
        Me.grdMain.MainView = Me.gvMain
        Me.grdMain.Name = "grdMain"
        Me.grdMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.riLingua, Me.riMemoEdit})
        Me.grdMain.ShowOnlyPredefinedDetails = True
        Me.grdMain.Size = New System.Drawing.Size(536, 329)
        Me.grdMain.TabIndex = 1
        Me.grdMain.Tag = "{AEA0E86B-E14F-4573-8EEE-39BCD03B5012}"
        Me.grdMain.UseEmbeddedNavigator = True
        Me.grdMain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvMain})
        '
        'bdsTraduzione
        '
        Me.bdsTraduzione.DataSource = GetType(frmTraduzioniCampo.DtoTraduzione)
        '
        'gvMain
        '
        Me.gvMain.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCodiceLingua, Me.colTraduzione})
        Me.gvMain.GridControl = Me.grdMain
        Me.gvMain.Name = "gvMain"
        Me.gvMain.OptionsCustomization.AllowGroup = False
        Me.gvMain.OptionsView.ColumnAutoWidth = False
        Me.gvMain.OptionsView.EnableAppearanceEvenRow = True
        Me.gvMain.OptionsView.EnableAppearanceOddRow = True
        Me.gvMain.OptionsView.RowAutoHeight = True
        Me.gvMain.OptionsView.ShowGroupPanel = False
        Me.gvMain.OptionsView.ShowViewCaption = True
        Me.gvMain.Tag = ""
        Me.gvMain.ViewCaption = "Valori tradotti"
        '
        'colCodiceLingua
        '
        Me.colCodiceLingua.Caption = "Lingua"
        Me.colCodiceLingua.ColumnEdit = Me.riLingua
        Me.colCodiceLingua.FieldName = "CodiceLingua"
        Me.colCodiceLingua.Name = "colCodiceLingua"
        Me.colCodiceLingua.Visible = True
        Me.colCodiceLingua.VisibleIndex = 0
        Me.colCodiceLingua.Width = 92
        '
        'riLingua
        '
        Me.riLingua.AutoHeight = False
        Me.riLingua.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup
        Me.riLingua.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.riLingua.DisplayMember = "Descrizione"
        Me.riLingua.Name = "riLingua"
        Me.riLingua.NullText = ""
        Me.riLingua.ValueMember = "Codice"
        '
        'colTraduzione
        '
        Me.colTraduzione.Caption = "Traduzione"
        Me.colTraduzione.ColumnEdit = Me.riMemoEdit
        Me.colTraduzione.FieldName = "Traduzione"
        Me.colTraduzione.Name = "colTraduzione"
        Me.colTraduzione.Visible = True
        Me.colTraduzione.VisibleIndex = 1
        Me.colTraduzione.Width = 360
        '
        'riMemoEdit
        '
        Me.riMemoEdit.AcceptsTab = True
        Me.riMemoEdit.MaxLength = frmTraduzioniCampo.MAX_LEN_TRADUZIONE
        Me.riMemoEdit.Name = "riMemoEdit"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(4, 333)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "OK"
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Location = New System.Drawing.Point(85, 333)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(75, 23)
        Me.btnAnnulla.TabIndex = 5
        Me.btnAnnulla.Text = "Annulla"
        '
        'frmTraduzioniCampo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BehaviorManager1.SetBehaviors(Me, New DevExpress.Utils.Behaviors.Behavior() {DevExpress.Utils.Behaviors.Common.PersistenceBehavior.Create(GetType(DevExpress.Utils.BehaviorSource.PersistenceBehaviorSourceForForm), Nothing, DevExpress.Utils.Behaviors.Common.Storage.EntryPoint, DevExpress.Utils.DefaultBoolean.[Default])})
        Me.CancelButton = Me.btnAnnulla
        Me.ClientSize = New System.Drawing.Size(536, 359)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.grdMain)
        Me.IconOptions.Icon = CType(resources.GetObject("frmTraduzioniCampo.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "frmTraduzioniCampo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Traduzioni"
        CType(Me.grdMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsTraduzione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riLingua, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riMemoEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdMain As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvMain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAnnulla As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents riLingua As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents bdsTraduzione As System.Windows.Forms.BindingSource
    Friend WithEvents colCodiceLingua As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTraduzione As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents riMemoEdit As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
End Class
End Namespace
