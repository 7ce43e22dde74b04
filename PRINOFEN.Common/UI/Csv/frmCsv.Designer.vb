Namespace UI.Csv
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCsv
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCsv))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ù = New DevExpress.XtraBars.Bar()
        Me.R = New DevExpress.XtraBars.BarSubItem()
        Me.bbiAggiorna = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSaveAs = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiDefault = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiReset = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEliminaLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.bbiAggiungi = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiElimina = New DevExpress.XtraBars.BarButtonItem()
        Me.beiLayout = New DevExpress.XtraBars.BarEditItem()
        Me.cboLayout = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.bbiConfermaSelezione = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.gridCsv = New DevExpress.XtraGrid.GridControl()
        Me.bdsRighe = New System.Windows.Forms.BindingSource(Me.components)
        Me.gvCsv = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridCsv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsRighe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvCsv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.AllowCustomization = False
        Me.BarManager1.AllowQuickCustomization = False
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.ù})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Images = Me.ImageList1
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.R, Me.bbiSaveAs, Me.bbiDefault, Me.bbiReset, Me.beiLayout, Me.bbiAggiungi, Me.bbiElimina, Me.BarSubItem1, Me.bbiAggiorna, Me.bbiEliminaLayout, Me.BarButtonItem1, Me.bbiConfermaSelezione})
        Me.BarManager1.MainMenu = Me.ù
        Me.BarManager1.MaxItemId = 12
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboLayout})
        '
        'ù
        '
        Me.ù.BarName = "Main menu"
        Me.ù.DockCol = 0
        Me.ù.DockRow = 0
        Me.ù.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.ù.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.R), New DevExpress.XtraBars.LinkPersistInfo(Me.BarSubItem1), New DevExpress.XtraBars.LinkPersistInfo(CType((DevExpress.XtraBars.BarLinkUserDefines.PaintStyle Or DevExpress.XtraBars.BarLinkUserDefines.Width), DevExpress.XtraBars.BarLinkUserDefines), Me.beiLayout, "", True, True, True, 217, Nothing, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiConfermaSelezione, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem1, True)})
        Me.ù.OptionsBar.AllowQuickCustomization = False
        Me.ù.OptionsBar.DrawDragBorder = False
        Me.ù.OptionsBar.MultiLine = True
        Me.ù.OptionsBar.UseWholeRow = True
        Me.ù.Text = "Main menu"
        '
        'R
        '
        Me.R.Border = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.R.Caption = "&Layout"
        Me.R.Id = 0
        Me.R.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAggiorna), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveAs), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiDefault), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiReset), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiEliminaLayout)})
        Me.R.Name = "R"
        '
        'bbiAggiorna
        '
        Me.bbiAggiorna.Caption = "Salva"
        Me.bbiAggiorna.Id = 8
        Me.bbiAggiorna.ImageOptions.ImageIndex = 17
        Me.bbiAggiorna.Name = "bbiAggiorna"
        '
        'bbiSaveAs
        '
        Me.bbiSaveAs.Caption = "Salva con nome"
        Me.bbiSaveAs.Id = 1
        Me.bbiSaveAs.ImageOptions.ImageIndex = 16
        Me.bbiSaveAs.Name = "bbiSaveAs"
        '
        'bbiDefault
        '
        Me.bbiDefault.Caption = "Imposta come predefinito"
        Me.bbiDefault.Id = 2
        Me.bbiDefault.ImageOptions.ImageIndex = 12
        Me.bbiDefault.Name = "bbiDefault"
        '
        'bbiReset
        '
        Me.bbiReset.Caption = "Reset"
        Me.bbiReset.Id = 3
        Me.bbiReset.ImageOptions.ImageIndex = 11
        Me.bbiReset.Name = "bbiReset"
        '
        'bbiEliminaLayout
        '
        Me.bbiEliminaLayout.Caption = "Elimina"
        Me.bbiEliminaLayout.Id = 9
        Me.bbiEliminaLayout.ImageOptions.ImageIndex = 3
        Me.bbiEliminaLayout.Name = "bbiEliminaLayout"
        '
        'BarSubItem1
        '
        Me.BarSubItem1.Border = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.BarSubItem1.Caption = "&Colonne utente"
        Me.BarSubItem1.Id = 7
        Me.BarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAggiungi), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiElimina)})
        Me.BarSubItem1.Name = "BarSubItem1"
        '
        'bbiAggiungi
        '
        Me.bbiAggiungi.Caption = "Aggiungi"
        Me.bbiAggiungi.Id = 5
        Me.bbiAggiungi.ImageOptions.ImageIndex = 14
        Me.bbiAggiungi.Name = "bbiAggiungi"
        '
        'bbiElimina
        '
        Me.bbiElimina.Caption = "Elimina"
        Me.bbiElimina.Id = 6
        Me.bbiElimina.ImageOptions.ImageIndex = 3
        Me.bbiElimina.Name = "bbiElimina"
        '
        'beiLayout
        '
        Me.beiLayout.Caption = "Layout corrente"
        Me.beiLayout.Edit = Me.cboLayout
        Me.beiLayout.EditWidth = 222
        Me.beiLayout.Id = 4
        Me.beiLayout.Name = "beiLayout"
        '
        'cboLayout
        '
        Me.cboLayout.AutoHeight = False
        Me.cboLayout.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboLayout.Name = "cboLayout"
        '
        'bbiConfermaSelezione
        '
        Me.bbiConfermaSelezione.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiConfermaSelezione.Caption = "Conferma selezione"
        Me.bbiConfermaSelezione.Id = 11
        Me.bbiConfermaSelezione.ImageOptions.Image = CType(resources.GetObject("bbiConfermaSelezione.ImageOptions.Image"), System.Drawing.Image)
        Me.bbiConfermaSelezione.ImageOptions.LargeImage = CType(resources.GetObject("bbiConfermaSelezione.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.bbiConfermaSelezione.Name = "bbiConfermaSelezione"
        Me.bbiConfermaSelezione.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        ToolTipTitleItem1.Text = "Conferma selezione (Invio)"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        Me.bbiConfermaSelezione.SuperTip = SuperToolTip1
        Me.bbiConfermaSelezione.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.BarButtonItem1.Caption = "Help"
        Me.BarButtonItem1.Id = 10
        Me.BarButtonItem1.ImageOptions.ImageIndex = 18
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(888, 24)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 498)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(888, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 24)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 474)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(888, 24)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 474)
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "001_38.ico")
        Me.ImageList1.Images.SetKeyName(1, "001_01.ico")
        Me.ImageList1.Images.SetKeyName(2, "Save.ico")
        Me.ImageList1.Images.SetKeyName(3, "Stop 2.ico")
        Me.ImageList1.Images.SetKeyName(4, "Advanced Options.ico")
        Me.ImageList1.Images.SetKeyName(5, "Callipers-icon.png")
        Me.ImageList1.Images.SetKeyName(6, "Preview-icon.png")
        Me.ImageList1.Images.SetKeyName(7, "printer.png")
        Me.ImageList1.Images.SetKeyName(8, "Wrench-2-icon.png")
        Me.ImageList1.Images.SetKeyName(9, "family-icon.png")
        Me.ImageList1.Images.SetKeyName(10, "Excel-icon.png")
        Me.ImageList1.Images.SetKeyName(11, "refresh_16.png")
        Me.ImageList1.Images.SetKeyName(12, "Check mark copy.png")
        Me.ImageList1.Images.SetKeyName(13, "Excel.png")
        Me.ImageList1.Images.SetKeyName(14, "Add-icon.png")
        Me.ImageList1.Images.SetKeyName(15, "help-icon.png")
        Me.ImageList1.Images.SetKeyName(16, "save-as-icon.png")
        Me.ImageList1.Images.SetKeyName(17, "save-icon.png")
        Me.ImageList1.Images.SetKeyName(18, "Help.ico")
        Me.ImageList1.Images.SetKeyName(19, "layout-header-footer-3-icon.png")
        Me.ImageList1.Images.SetKeyName(20, "layout-select-footer-icon.png")
        Me.ImageList1.Images.SetKeyName(21, "Center-icon.png")
        Me.ImageList1.Images.SetKeyName(22, "Left-align-icon.png")
        Me.ImageList1.Images.SetKeyName(23, "Right-align-icon.png")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Excel-16.gif")
        Me.ImageList2.Images.SetKeyName(1, "Preview-icon.png")
        Me.ImageList2.Images.SetKeyName(2, "Help-and-support-icon.png")
        Me.ImageList2.Images.SetKeyName(3, "Help.ico")
        Me.ImageList2.Images.SetKeyName(4, "xlsx-win-icon.png")
        '
        'gridCsv
        '
        Me.gridCsv.DataSource = Me.bdsRighe
        Me.gridCsv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridCsv.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.ImageList = Me.ImageList2
        Me.gridCsv.EmbeddedNavigator.Buttons.NextPage.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.Prev.Visible = False
        Me.gridCsv.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.gridCsv.EmbeddedNavigator.CustomButtons.AddRange(New DevExpress.XtraEditors.NavigatorCustomButton() {New DevExpress.XtraEditors.NavigatorCustomButton(-1, 0, True, True, "Esporta in Excel", "ExcelExport"), New DevExpress.XtraEditors.NavigatorCustomButton(-1, 4, True, True, "Esporta in Excel (DataAware)", "ExcelExportDA"), New DevExpress.XtraEditors.NavigatorCustomButton(-1, 1, True, True, "Anteprima di stampa", "Print"), New DevExpress.XtraEditors.NavigatorCustomButton(-1, 3, True, False, "Help Online", "Help")})
        Me.gridCsv.Location = New System.Drawing.Point(0, 24)
        Me.gridCsv.MainView = Me.gvCsv
        Me.gridCsv.MenuManager = Me.BarManager1
        Me.gridCsv.Name = "gridCsv"
        Me.gridCsv.ShowOnlyPredefinedDetails = True
        Me.gridCsv.Size = New System.Drawing.Size(888, 474)
        Me.gridCsv.TabIndex = 4
        Me.gridCsv.UseEmbeddedNavigator = True
        Me.gridCsv.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvCsv})
        '
        'gvCsv
        '
        Me.gvCsv.Appearance.HeaderPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.gvCsv.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvCsv.AppearancePrint.EvenRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.gvCsv.AppearancePrint.EvenRow.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.gvCsv.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvCsv.AppearancePrint.EvenRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.gvCsv.AppearancePrint.FilterPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.gvCsv.AppearancePrint.FilterPanel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(181, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.gvCsv.AppearancePrint.FilterPanel.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.FooterPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.gvCsv.AppearancePrint.FooterPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.gvCsv.AppearancePrint.FooterPanel.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.gvCsv.AppearancePrint.GroupFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.gvCsv.AppearancePrint.GroupFooter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.gvCsv.AppearancePrint.GroupFooter.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.gvCsv.AppearancePrint.GroupRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.gvCsv.AppearancePrint.GroupRow.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(181, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.gvCsv.AppearancePrint.GroupRow.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.gvCsv.AppearancePrint.GroupRow.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.GroupRow.Options.UseFont = True
        Me.gvCsv.AppearancePrint.HeaderPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.gvCsv.AppearancePrint.HeaderPanel.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(181, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.gvCsv.AppearancePrint.HeaderPanel.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Bold)
        Me.gvCsv.AppearancePrint.HeaderPanel.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.gvCsv.AppearancePrint.OddRow.Options.UseBackColor = True
        Me.gvCsv.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.gvCsv.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvCsv.AppearancePrint.OddRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.gvCsv.GridControl = Me.gridCsv
        Me.gvCsv.Name = "gvCsv"
        Me.gvCsv.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvCsv.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvCsv.OptionsBehavior.AllowIncrementalSearch = True
        Me.gvCsv.OptionsBehavior.AutoExpandAllGroups = True
        Me.gvCsv.OptionsBehavior.Editable = False
        Me.gvCsv.OptionsCustomization.AllowRowSizing = True
        Me.gvCsv.OptionsCustomization.CustomizationFormSearchBoxVisible = True
        Me.gvCsv.OptionsFilter.ShowAllTableValuesInFilterPopup = True
        Me.gvCsv.OptionsFilter.UseNewCustomFilterDialog = True
        Me.gvCsv.OptionsFind.AlwaysVisible = True
        Me.gvCsv.OptionsFind.FindDelay = 100
        Me.gvCsv.OptionsPrint.AutoWidth = False
        Me.gvCsv.OptionsPrint.EnableAppearanceEvenRow = True
        Me.gvCsv.OptionsPrint.EnableAppearanceOddRow = True
        Me.gvCsv.OptionsPrint.ExpandAllDetails = True
        Me.gvCsv.OptionsPrint.PrintHorzLines = False
        Me.gvCsv.OptionsPrint.PrintVertLines = False
        Me.gvCsv.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.gvCsv.OptionsSelection.MultiSelect = True
        Me.gvCsv.OptionsView.ColumnAutoWidth = False
        Me.gvCsv.OptionsView.EnableAppearanceEvenRow = True
        Me.gvCsv.OptionsView.EnableAppearanceOddRow = True
        Me.gvCsv.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
        Me.gvCsv.OptionsView.HeaderFilterButtonShowMode = DevExpress.XtraEditors.Controls.FilterButtonShowMode.Button
        Me.gvCsv.OptionsView.ShowAutoFilterRow = True
        Me.gvCsv.OptionsView.ShowFooter = True
        '
        'frmCsv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(888, 498)
        Me.Controls.Add(Me.gridCsv)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCsv"
        Me.Text = "Data Viewer"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridCsv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsRighe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvCsv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents ù As DevExpress.XtraBars.Bar
    Friend WithEvents R As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiSaveAs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiDefault As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiReset As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents beiLayout As DevExpress.XtraBars.BarEditItem
    Friend WithEvents cboLayout As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents gridCsv As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvCsv As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents bbiAggiungi As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiElimina As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiAggiorna As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiEliminaLayout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiConfermaSelezione As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bdsRighe As BindingSource
End Class
End Namespace
