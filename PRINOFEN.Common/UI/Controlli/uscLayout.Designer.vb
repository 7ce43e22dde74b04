Namespace UI.Controlli
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscLayout
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uscLayout))
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions3 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject5 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject6 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject7 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject8 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions5 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject9 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject10 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject11 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject12 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions7 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject13 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject14 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject15 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject16 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions9 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject17 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject18 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject19 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject20 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions11 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject21 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject22 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject23 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject24 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim EditorButtonImageOptions13 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject25 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject26 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject27 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject28 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim StubGlyphOptions1 As DevExpress.Utils.Drawing.StubGlyphOptions = New DevExpress.Utils.Drawing.StubGlyphOptions()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Lke = New DevExpress.XtraEditors.SearchLookUpEdit()
        Me.bdsLayout = New System.Windows.Forms.BindingSource(Me.components)
        Me.SearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDescrizione = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colVisibilita = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCodiceUtenteCreazione = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        Me.XtraSaveFileDialog1 = New DevExpress.XtraEditors.XtraSaveFileDialog(Me.components)
        Me.XtraOpenFileDialog1 = New DevExpress.XtraEditors.XtraOpenFileDialog(Me.components)
        CType(Me.Lke.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Default-icon.png")
        Me.ImageList1.Images.SetKeyName(1, "Delete-icon.png")
        Me.ImageList1.Images.SetKeyName(2, "refresh-icon.png")
        Me.ImageList1.Images.SetKeyName(3, "Save-as-icon.png")
        Me.ImageList1.Images.SetKeyName(4, "Save-icon.png")
        Me.ImageList1.Images.SetKeyName(5, "security-unlock-icon.png")
        Me.ImageList1.Images.SetKeyName(6, "User-Group-icon.png")
        '
        'Lke
        '
        Me.Lke.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lke.Location = New System.Drawing.Point(0, 0)
        Me.Lke.Name = "Lke"
        Me.Lke.Properties.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFit
        EditorButtonImageOptions1.EnableTransparency = False
        EditorButtonImageOptions1.Image = Global.PRINOFEN.Common.My.Resources.Resources.Save_as_icon
        ToolTipTitleItem1.Text = "Salva con nome"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Salva le impostazioni correnti in un nuovo layout."
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        EditorButtonImageOptions3.Image = CType(resources.GetObject("EditorButtonImageOptions9.Image"), System.Drawing.Image)
        ToolTipTitleItem2.Text = "Salva"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Salva le modifiche apportate al layout corrente."
        SuperToolTip2.Items.Add(ToolTipTitleItem2)
        SuperToolTip2.Items.Add(ToolTipItem2)
        EditorButtonImageOptions5.Image = CType(resources.GetObject("EditorButtonImageOptions10.Image"), System.Drawing.Image)
        ToolTipTitleItem3.Text = "Elimina"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Elimina il layout corrente."
        SuperToolTip3.Items.Add(ToolTipTitleItem3)
        SuperToolTip3.Items.Add(ToolTipItem3)
        EditorButtonImageOptions7.Image = CType(resources.GetObject("EditorButtonImageOptions11.Image"), System.Drawing.Image)
        ToolTipTitleItem4.Text = "Ripristina"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Ripristina il layout originale."
        SuperToolTip4.Items.Add(ToolTipTitleItem4)
        SuperToolTip4.Items.Add(ToolTipItem4)
        EditorButtonImageOptions9.Image = CType(resources.GetObject("EditorButtonImageOptions12.Image"), System.Drawing.Image)
        ToolTipTitleItem5.Text = "Imposta come default"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Imposta il layout corrente come default (il layout si caricherà automaticamente a" &
    "ll’apertura)."
        SuperToolTip5.Items.Add(ToolTipTitleItem5)
        SuperToolTip5.Items.Add(ToolTipItem5)
        EditorButtonImageOptions11.Image = CType(resources.GetObject("EditorButtonImageOptions13.Image"), System.Drawing.Image)
        SuperToolTip6.AllowHtmlText = DevExpress.Utils.DefaultBoolean.[True]
        ToolTipTitleItem6.Text = "Inverti visibilità"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Cambia la visibilità del layout da pubblica a privata o viceversa."
        SuperToolTip6.Items.Add(ToolTipTitleItem6)
        SuperToolTip6.Items.Add(ToolTipItem6)
        EditorButtonImageOptions13.Image = Global.PRINOFEN.Common.My.Resources.Resources.User_Group_icon
        ToolTipTitleItem7.Text = "Mostra/nascondi i layout di tutti gli utenti"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Mostra o nascondi i layout privati di tutti gli utenti"
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.Lke.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", "SalvaConNome", SuperToolTip1, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions3, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", "Salva", SuperToolTip2, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions5, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject9, SerializableAppearanceObject10, SerializableAppearanceObject11, SerializableAppearanceObject12, "", "Elimina", SuperToolTip3, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions7, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject13, SerializableAppearanceObject14, SerializableAppearanceObject15, SerializableAppearanceObject16, "", "Ripristina", SuperToolTip4, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions9, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject17, SerializableAppearanceObject18, SerializableAppearanceObject19, SerializableAppearanceObject20, "", "Default", SuperToolTip5, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions11, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject21, SerializableAppearanceObject22, SerializableAppearanceObject23, SerializableAppearanceObject24, "", "Visibilita", SuperToolTip6, DevExpress.Utils.ToolTipAnchor.Default), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, False, False, EditorButtonImageOptions13, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject25, SerializableAppearanceObject26, SerializableAppearanceObject27, SerializableAppearanceObject28, "", "MostraTutto", SuperToolTip7, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.Lke.Properties.DataSource = Me.bdsLayout
        Me.Lke.Properties.DisplayMember = "Descrizione"
        Me.Lke.Properties.MaxLength = 50
        Me.Lke.Properties.NullText = ""
        Me.Lke.Properties.PopupView = Me.SearchLookUpEdit1View
        Me.Lke.Properties.PopupWidthMode = DevExpress.XtraEditors.PopupWidthMode.ContentWidth
        Me.Lke.Properties.ShowClearButton = False
        Me.Lke.Properties.ValueMember = "Id"
        Me.Lke.Size = New System.Drawing.Size(324, 24)
        Me.Lke.TabIndex = 0
        '
        'bdsLayout
        '
        Me.bdsLayout.DataSource = GetType(PRINOFEN.Common.Core.Layout)
        '
        'SearchLookUpEdit1View
        '
        Me.SearchLookUpEdit1View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDescrizione, Me.colVisibilita, Me.colCodiceUtenteCreazione})
        Me.SearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.SearchLookUpEdit1View.Name = "SearchLookUpEdit1View"
        Me.SearchLookUpEdit1View.OptionsBehavior.Editable = False
        Me.SearchLookUpEdit1View.OptionsBehavior.ReadOnly = True
        Me.SearchLookUpEdit1View.OptionsDetail.EnableMasterViewMode = False
        Me.SearchLookUpEdit1View.OptionsFind.FindDelay = 100
        Me.SearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SearchLookUpEdit1View.OptionsView.EnableAppearanceEvenRow = True
        Me.SearchLookUpEdit1View.OptionsView.EnableAppearanceOddRow = True
        Me.SearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        Me.SearchLookUpEdit1View.OptionsView.ShowIndicator = False
        '
        'colDescrizione
        '
        Me.BehaviorManager1.SetBehaviors(Me.colDescrizione, New DevExpress.Utils.Behaviors.Behavior() {DevExpress.Utils.Behaviors.Common.StubGlyphBehavior.Create(GetType(DevExpress.XtraGrid.Views.Grid.BehaviorSource.StubGlyphBehaviorSourceForGridColumn), StubGlyphOptions1, New System.Drawing.Size(16, 16))})
        Me.colDescrizione.Caption = "Descrizione"
        Me.colDescrizione.FieldName = "Descrizione"
        Me.colDescrizione.Name = "colDescrizione"
        Me.colDescrizione.OptionsColumn.AllowEdit = False
        Me.colDescrizione.OptionsColumn.ReadOnly = True
        Me.colDescrizione.Visible = True
        Me.colDescrizione.VisibleIndex = 0
        Me.colDescrizione.Width = 455
        '
        'colVisibilita
        '
        Me.colVisibilita.Caption = "Visibilità"
        Me.colVisibilita.FieldName = "Visibilita"
        Me.colVisibilita.Name = "colVisibilita"
        Me.colVisibilita.OptionsColumn.AllowEdit = False
        Me.colVisibilita.OptionsColumn.ReadOnly = True
        Me.colVisibilita.Visible = True
        Me.colVisibilita.VisibleIndex = 1
        Me.colVisibilita.Width = 116
        '
        'colCodiceUtenteCreazione
        '
        Me.colCodiceUtenteCreazione.Caption = "Cod. utente"
        Me.colCodiceUtenteCreazione.FieldName = "CodiceUtenteCreazione"
        Me.colCodiceUtenteCreazione.Name = "colCodiceUtenteCreazione"
        Me.colCodiceUtenteCreazione.OptionsColumn.AllowEdit = False
        Me.colCodiceUtenteCreazione.OptionsColumn.ReadOnly = True
        Me.colCodiceUtenteCreazione.Visible = True
        Me.colCodiceUtenteCreazione.VisibleIndex = 2
        Me.colCodiceUtenteCreazione.Width = 121
        '
        'XtraSaveFileDialog1
        '
        Me.XtraSaveFileDialog1.DefaultExt = "json"
        Me.XtraSaveFileDialog1.FileName = "XtraSaveFileDialog1"
        Me.XtraSaveFileDialog1.Filter = "JSON file (*.json)|*.json"
        Me.XtraSaveFileDialog1.Title = "Esporta layout"
        '
        'XtraOpenFileDialog1
        '
        Me.XtraOpenFileDialog1.DefaultExt = "json"
        Me.XtraOpenFileDialog1.Filter = "JSON file (*.json)|*.json"
        Me.XtraOpenFileDialog1.Title = "Importa layout"
        '
        'uscLayout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Lke)
        Me.Name = "uscLayout"
        Me.Size = New System.Drawing.Size(324, 22)
        CType(Me.Lke.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bdsLayout As BindingSource
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents Lke As DevExpress.XtraEditors.SearchLookUpEdit
    Friend WithEvents SearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDescrizione As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVisibilita As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCodiceUtenteCreazione As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
    Friend WithEvents XtraSaveFileDialog1 As DevExpress.XtraEditors.XtraSaveFileDialog
    Friend WithEvents XtraOpenFileDialog1 As DevExpress.XtraEditors.XtraOpenFileDialog
End Class
End Namespace
