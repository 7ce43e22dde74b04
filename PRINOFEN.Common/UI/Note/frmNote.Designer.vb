Namespace UI.Note
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNote(Of TOggetto As Structure, TCategoria As Structure)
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
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject5 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject6 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject7 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject8 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.NavBarControl1 = New DevExpress.XtraNavBar.NavBarControl()
        Me.nbgCategorie = New DevExpress.XtraNavBar.NavBarGroup()
        Me.NavBarGroup1 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.nbiSalvaEsci = New DevExpress.XtraNavBar.NavBarItem()
        Me.nbiEsci = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarGroup2 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.nbiModelli = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarGroup3 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.nbiHelp = New DevExpress.XtraNavBar.NavBarItem()
        Me.grdNote = New DevExpress.XtraGrid.GridControl()
        Me.bdsNoteDettagli = New System.Windows.Forms.BindingSource(Me.components)
        Me.gvNote = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colPosizione = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTesto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.riMemoEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.colEvidenzia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTraduzioni = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.riLinkTraduzioni = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.riRichText = New DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit()
        Me.riBtnTraduzioni = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        CType(Me.NavBarControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsNoteDettagli, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riMemoEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riLinkTraduzioni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riRichText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riBtnTraduzioni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel1.SuspendLayout()
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel2.SuspendLayout()
        Me.SplitContainerControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavBarControl1
        '
        Me.NavBarControl1.ActiveGroup = Me.nbgCategorie
        Me.NavBarControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NavBarControl1.Groups.AddRange(New DevExpress.XtraNavBar.NavBarGroup() {Me.nbgCategorie, Me.NavBarGroup1, Me.NavBarGroup2, Me.NavBarGroup3})
        Me.NavBarControl1.Items.AddRange(New DevExpress.XtraNavBar.NavBarItem() {Me.nbiSalvaEsci, Me.nbiEsci, Me.nbiModelli, Me.nbiHelp})
        Me.NavBarControl1.Location = New System.Drawing.Point(0, 0)
        Me.NavBarControl1.Name = "NavBarControl1"
        Me.NavBarControl1.OptionsNavPane.ExpandedWidth = 153
        Me.NavBarControl1.Size = New System.Drawing.Size(153, 463)
        Me.NavBarControl1.TabIndex = 0
        Me.NavBarControl1.Text = "NavBarControl1"
        '
        'nbgCategorie
        '
        Me.nbgCategorie.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbgCategorie.Appearance.Options.UseFont = True
        Me.nbgCategorie.Caption = "Categorie (F8)"
        Me.nbgCategorie.Expanded = True
        Me.nbgCategorie.ImageOptions.SmallImage = My.Resources.Resources.group_16x16
        Me.nbgCategorie.Name = "nbgCategorie"
        '
        'NavBarGroup1
        '
        Me.NavBarGroup1.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.NavBarGroup1.Appearance.Options.UseFont = True
        Me.NavBarGroup1.Caption = "Funzioni"
        Me.NavBarGroup1.Expanded = True
        Me.NavBarGroup1.ImageOptions.SmallImage = My.Resources.Resources.ide_16x16
        Me.NavBarGroup1.ItemLinks.AddRange(New DevExpress.XtraNavBar.NavBarItemLink() {New DevExpress.XtraNavBar.NavBarItemLink(Me.nbiSalvaEsci), New DevExpress.XtraNavBar.NavBarItemLink(Me.nbiEsci)})
        Me.NavBarGroup1.Name = "NavBarGroup1"
        '
        'nbiSalvaEsci
        '
        Me.nbiSalvaEsci.Caption = "Salva ed esce (F10)"
        Me.nbiSalvaEsci.ImageOptions.SmallImage = My.Resources.Resources.saveandclose_16x16
        Me.nbiSalvaEsci.Name = "nbiSalvaEsci"
        '
        'nbiEsci
        '
        Me.nbiEsci.Caption = "Esci"
        Me.nbiEsci.ImageOptions.SmallImage = My.Resources.Resources.close_16x16
        Me.nbiEsci.Name = "nbiEsci"
        '
        'NavBarGroup2
        '
        Me.NavBarGroup2.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.NavBarGroup2.Appearance.Options.UseFont = True
        Me.NavBarGroup2.Caption = "Collegamenti"
        Me.NavBarGroup2.Expanded = True
        Me.NavBarGroup2.ImageOptions.SmallImage = My.Resources.Resources.doublenext_16x16
        Me.NavBarGroup2.ItemLinks.AddRange(New DevExpress.XtraNavBar.NavBarItemLink() {New DevExpress.XtraNavBar.NavBarItemLink(Me.nbiModelli)})
        Me.NavBarGroup2.Name = "NavBarGroup2"
        '
        'nbiModelli
        '
        Me.nbiModelli.Caption = "Modelli di nota"
        Me.nbiModelli.ImageOptions.SmallImage = My.Resources.Resources.bonote_16x16
        Me.nbiModelli.Name = "nbiModelli"
        '
        'NavBarGroup3
        '
        Me.NavBarGroup3.Appearance.Font = New System.Drawing.Font("Tahoma", 7.854546!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NavBarGroup3.Appearance.Options.UseFont = True
        Me.NavBarGroup3.Caption = "Help"
        Me.NavBarGroup3.Expanded = True
        Me.NavBarGroup3.ImageOptions.SmallImage = My.Resources.Resources.question_16x16
        Me.NavBarGroup3.ItemLinks.AddRange(New DevExpress.XtraNavBar.NavBarItemLink() {New DevExpress.XtraNavBar.NavBarItemLink(Me.nbiHelp)})
        Me.NavBarGroup3.Name = "NavBarGroup3"
        '
        'nbiHelp
        '
        Me.nbiHelp.Caption = "Help online"
        Me.nbiHelp.ImageOptions.SmallImage = My.Resources.Resources.index_16x16
        Me.nbiHelp.Name = "nbiHelp"
        '
        'grdNote
        '
        Me.grdNote.DataSource = Me.bdsNoteDettagli
        Me.grdNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdNote.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.grdNote.EmbeddedNavigator.Buttons.PrevPage.Visible = False
        Me.grdNote.EmbeddedNavigator.CustomButtons.AddRange(New DevExpress.XtraEditors.NavigatorCustomButton() {New DevExpress.XtraEditors.NavigatorCustomButton(-1, 14, False, True, "Inserisci sopra", "Inserisci"), New DevExpress.XtraEditors.NavigatorCustomButton(-1, 13, False, True, "Unisci note selezionate", "UNISCI")})
        Me.grdNote.Location = New System.Drawing.Point(0, 0)
        Me.grdNote.MainView = Me.gvNote
        Me.grdNote.Name = "grdNote"
        Me.grdNote.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.riRichText, Me.riBtnTraduzioni, Me.riLinkTraduzioni, Me.riMemoEdit})
        Me.grdNote.Size = New System.Drawing.Size(567, 463)
        Me.grdNote.TabIndex = 1
        Me.grdNote.UseEmbeddedNavigator = True
        Me.grdNote.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvNote})
        '
        'bdsNoteDettagli
        '
        Me.bdsNoteDettagli.DataSource = GetType(Core.Note.NotaDettaglio)
        '
        'gvNote
        '
        Me.gvNote.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.gvNote.Appearance.ViewCaption.Options.UseFont = True
        Me.gvNote.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colPosizione, Me.colTesto, Me.colEvidenzia, Me.ColTraduzioni})
        Me.gvNote.GridControl = Me.grdNote
        Me.gvNote.Name = "gvNote"
        Me.gvNote.OptionsBehavior.AllowPixelScrolling = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvNote.OptionsBehavior.AutoSelectAllInEditor = False
        Me.gvNote.OptionsCustomization.AllowSort = False
        Me.gvNote.OptionsDetail.EnableMasterViewMode = False
        Me.gvNote.OptionsNavigation.EnterMoveNextColumn = True
        Me.gvNote.OptionsNavigation.UseTabKey = False
        Me.gvNote.OptionsSelection.MultiSelect = True
        Me.gvNote.OptionsView.EnableAppearanceEvenRow = True
        Me.gvNote.OptionsView.EnableAppearanceOddRow = True
        Me.gvNote.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.gvNote.OptionsView.RowAutoHeight = True
        Me.gvNote.OptionsView.ShowGroupPanel = False
        Me.gvNote.OptionsView.ShowViewCaption = True
        Me.gvNote.RowHeight = 75
        Me.gvNote.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colPosizione, DevExpress.Data.ColumnSortOrder.Ascending)})
        Me.gvNote.ViewCaption = "Categoria"
        '
        'colPosizione
        '
        Me.colPosizione.FieldName = "Posizione"
        Me.colPosizione.MaxWidth = 76
        Me.colPosizione.Name = "colPosizione"
        Me.colPosizione.Visible = True
        Me.colPosizione.VisibleIndex = 0
        Me.colPosizione.Width = 66
        '
        'colTesto
        '
        Me.colTesto.AppearanceCell.Options.UseTextOptions = True
        Me.colTesto.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.colTesto.Caption = "Testo"
        Me.colTesto.ColumnEdit = Me.riMemoEdit
        Me.colTesto.FieldName = "Testo.ValoreStandard"
        Me.colTesto.Name = "colTesto"
        Me.colTesto.Visible = True
        Me.colTesto.VisibleIndex = 1
        Me.colTesto.Width = 362
        '
        'riMemoEdit
        '
        Me.riMemoEdit.AcceptsTab = True
        Me.riMemoEdit.MaxLength = 8000
        Me.riMemoEdit.Name = "riMemoEdit"
        '
        'colEvidenzia
        '
        Me.colEvidenzia.Caption = "Evidenzia"
        Me.colEvidenzia.FieldName = "Evidenzia"
        Me.colEvidenzia.MaxWidth = 66
        Me.colEvidenzia.Name = "colEvidenzia"
        Me.colEvidenzia.Visible = True
        Me.colEvidenzia.VisibleIndex = 2
        Me.colEvidenzia.Width = 58
        '
        'ColTraduzioni
        '
        Me.ColTraduzioni.Caption = "Traduzioni"
        Me.ColTraduzioni.ColumnEdit = Me.riLinkTraduzioni
        Me.ColTraduzioni.FieldName = "ColTraduzioni"
        Me.ColTraduzioni.Name = "ColTraduzioni"
        Me.ColTraduzioni.UnboundType = DevExpress.Data.UnboundColumnType.[String]
        Me.ColTraduzioni.Visible = True
        Me.ColTraduzioni.VisibleIndex = 3
        Me.ColTraduzioni.Width = 50
        '
        'riLinkTraduzioni
        '
        Me.riLinkTraduzioni.ImageAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.riLinkTraduzioni.Name = "riLinkTraduzioni"
        Me.riLinkTraduzioni.SingleClick = True
        '
        'riRichText
        '
        Me.riRichText.AcceptsTab = True
        Me.riRichText.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[False]
        Me.riRichText.DocumentFormat = DevExpress.XtraRichEdit.DocumentFormat.PlainText
        Me.riRichText.MaxHeight = 5000
        Me.riRichText.Name = "riRichText"
        Me.riRichText.OptionsBehavior.ShowPopupMenu = DevExpress.XtraRichEdit.DocumentCapability.Enabled
        Me.riRichText.OptionsBehavior.Touch = DevExpress.XtraRichEdit.DocumentCapability.Disabled
        Me.riRichText.OptionsExport.PlainText.ExportBulletsAndNumbering = False
        Me.riRichText.ShowCaretInReadOnly = False
        '
        'riBtnTraduzioni
        '
        Me.riBtnTraduzioni.AutoHeight = False
        EditorButtonImageOptions1.Image = My.Resources.Resources.language_skills_icon_14
        ToolTipTitleItem2.Text = "Traduzioni"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Apre la gestione delle traduzioni"
        SuperToolTip2.Items.Add(ToolTipTitleItem2)
        SuperToolTip2.Items.Add(ToolTipItem2)
        Me.riBtnTraduzioni.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", 10, True, True, True, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", Nothing, SuperToolTip2, DevExpress.Utils.ToolTipAnchor.[Default])})
        Me.riBtnTraduzioni.Name = "riBtnTraduzioni"
        Me.riBtnTraduzioni.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.NavBarControl1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.grdNote)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(730, 463)
        Me.SplitContainerControl1.SplitterPosition = 153
        Me.SplitContainerControl1.TabIndex = 2
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'frmNote
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = My.MySettings.Default.frmNoteSize
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.KeyPreview = True
        Me.Location = My.MySettings.Default.frmNoteLocation
        Me.Name = "frmNote"
        Me.Text = "Note"
        CType(Me.NavBarControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsNoteDettagli, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riMemoEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riLinkTraduzioni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riRichText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riBtnTraduzioni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents NavBarControl1 As DevExpress.XtraNavBar.NavBarControl
    Friend WithEvents nbgCategorie As DevExpress.XtraNavBar.NavBarGroup
    Friend WithEvents grdNote As DevExpress.XtraGrid.GridControl
    Friend WithEvents bdsNoteDettagli As System.Windows.Forms.BindingSource
    Friend WithEvents colPosizione As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTesto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents gvNote As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NavBarGroup1 As DevExpress.XtraNavBar.NavBarGroup
    Friend WithEvents nbiSalvaEsci As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents nbiEsci As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarGroup2 As DevExpress.XtraNavBar.NavBarGroup
    Friend WithEvents nbiModelli As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents riRichText As DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit
    Friend WithEvents NavBarGroup3 As DevExpress.XtraNavBar.NavBarGroup
    Friend WithEvents nbiHelp As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents colEvidenzia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTraduzioni As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents riBtnTraduzioni As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents riLinkTraduzioni As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents riMemoEdit As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
End Class
End Namespace
