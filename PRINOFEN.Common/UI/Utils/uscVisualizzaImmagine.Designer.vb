Namespace UI.Utils
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscVisualizzaImmagine
#Region " Windows Form Designer generated code "
    
    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents bbiAnteprima1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiStampa As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiFit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiZoom100 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSX As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiDX As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSwitch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiImpostazioni As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiEsc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents bbiAnteprima As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPopUpStampa As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RepositoryItemTrackBar1 As DevExpress.XtraEditors.Repository.RepositoryItemTrackBar
    Friend WithEvents GdViewer1 As GdPicture14.GdViewer
    Friend WithEvents SvgImageCollection1 As DevExpress.Utils.SvgImageCollection
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem11 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uscVisualizzaImmagine))
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem13 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem15 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem15 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem17 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem17 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem19 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem19 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.bbiAnteprima1 = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiStampa = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPopUpStampa = New DevExpress.XtraBars.BarButtonItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.bbiAnteprima = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiFit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiZoom100 = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSX = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiDX = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEsc = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSwitch = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiImpostazioni = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.RepositoryItemTrackBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemTrackBar()
        Me.GdViewer1 = New GdPicture14.GdViewer()
        Me.SvgImageCollection1 = New DevExpress.Utils.SvgImageCollection(Me.components)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAnteprima1, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStampa, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPopUpStampa), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiFit, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiZoom100), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSX, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiDX), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiEdit, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSwitch, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiImpostazioni, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarStaticItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiEsc, True)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DisableClose = True
        Me.Bar2.OptionsBar.DisableCustomization = True
        Me.Bar2.OptionsBar.DrawDragBorder = False
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'bbiAnteprima1
        '
        Me.bbiAnteprima1.Caption = "Anteprima"
        Me.bbiAnteprima1.Id = 1
        Me.bbiAnteprima1.ImageOptions.ImageUri.Uri = "Preview;Svg"
        Me.bbiAnteprima1.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiAnteprima1.Name = "bbiAnteprima1"
        ToolTipTitleItem11.Text = "Anteprima"
        ToolTipItem11.LeftIndent = 6
        ToolTipItem11.Text = "Mostra l’anteprima di stampa e permette di modificare le impostazioni di stampa"
        SuperToolTip6.Items.Add(ToolTipTitleItem11)
        SuperToolTip6.Items.Add(ToolTipItem11)
        Me.bbiAnteprima1.SuperTip = SuperToolTip6
        '
        'bbiStampa
        '
        Me.bbiStampa.Caption = "Stampa"
        Me.bbiStampa.Id = 8
        Me.bbiStampa.ImageOptions.ImageUri.Uri = "diagramicons/quickprint;Svg"
        Me.bbiStampa.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiStampa.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F3)
        Me.bbiStampa.Name = "bbiStampa"
        ToolTipTitleItem9.Text = "Stampa"
        ToolTipItem9.LeftIndent = 6
        ToolTipItem9.Text = "Stampa dall’ultima stampante utilizzata e chiude il  viewer."
        SuperToolTip5.Items.Add(ToolTipTitleItem9)
        SuperToolTip5.Items.Add(ToolTipItem9)
        Me.bbiStampa.SuperTip = SuperToolTip5
        '
        'bbiPopUpStampa
        '
        Me.bbiPopUpStampa.Caption = "Stampa..."
        Me.bbiPopUpStampa.Id = 9
        Me.bbiPopUpStampa.ImageOptions.ImageUri.Uri = "PrintDialog;Svg"
        Me.bbiPopUpStampa.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiPopUpStampa.Name = "bbiPopUpStampa"
        ToolTipTitleItem3.Text = "Stampa..."
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Permette di stampare scegliendo la stampante desiderata e le relative impostazio" & _
            "ni."
        SuperToolTip3.Items.Add(ToolTipTitleItem3)
        SuperToolTip3.Items.Add(ToolTipItem3)
        Me.bbiPopUpStampa.SuperTip = SuperToolTip3
        '
        'BarManager1
        '
        Me.BarManager1.AllowCustomization = False
        Me.BarManager1.AllowMoveBarOnToolbar = False
        Me.BarManager1.AllowQuickCustomization = False
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Images = Me.ImageList2
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.bbiAnteprima, Me.bbiAnteprima1, Me.bbiFit, Me.bbiZoom100, Me.bbiSX, Me.bbiDX, Me.bbiStampa, Me.bbiPopUpStampa, Me.bbiEsc, Me.bbiEdit, Me.bbiSwitch, Me.bsiImpostazioni, Me.BarStaticItem1})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 17
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTrackBar1})
        Me.BarManager1.UseAltKeyForMenu = False
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(954, 36)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 574)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(954, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 36)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 538)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(954, 36)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 538)
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "green-picture-icon.png")
        Me.ImageList2.Images.SetKeyName(1, "yellow-picture-icon.png")
        '
        'bbiAnteprima
        '
        Me.bbiAnteprima.Caption = "Anteprima"
        Me.bbiAnteprima.Id = 0
        Me.bbiAnteprima.Name = "bbiAnteprima"
        '
        'bbiFit
        '
        Me.bbiFit.Caption = "Zoom Fit"
        Me.bbiFit.Id = 4
        Me.bbiFit.ImageOptions.ImageUri.Uri = "fittodrawing"
        Me.bbiFit.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiFit.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.NumPad0), System.Windows.Forms.Keys))
        Me.bbiFit.Name = "bbiFit"
        ToolTipTitleItem13.Text = "Zoom fit"
        ToolTipItem13.LeftIndent = 6
        ToolTipItem13.Text = "Adatta l’immagine alla finestra"
        SuperToolTip4.Items.Add(ToolTipTitleItem13)
        SuperToolTip4.Items.Add(ToolTipItem13)
        Me.bbiFit.SuperTip = SuperToolTip4
        '
        'bbiZoom100
        '
        Me.bbiZoom100.Caption = "Zoom 100"
        Me.bbiZoom100.Id = 5
        Me.bbiZoom100.ImageOptions.ImageIndex = 0
        Me.bbiZoom100.ImageOptions.ImageUri.Uri = "Zoom100;Svg"
        Me.bbiZoom100.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiZoom100.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
                            Or System.Windows.Forms.Keys.NumPad0), System.Windows.Forms.Keys))
        Me.bbiZoom100.Name = "bbiZoom100"
        ToolTipTitleItem1.Text = "Zoom 100"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Mostra l’immagine nelle sue dimensioni effettive"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        Me.bbiZoom100.SuperTip = SuperToolTip1
        '
        'bbiSX
        '
        Me.bbiSX.Caption = "SX"
        Me.bbiSX.Id = 6
        Me.bbiSX.ImageOptions.ImageIndex = 4
        Me.bbiSX.ImageOptions.ImageUri.Uri = "pdf%20viewer/rotatecounterclockwise;Svg"
        Me.bbiSX.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiSX.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Oemcomma), System.Windows.Forms.Keys))
        Me.bbiSX.Name = "bbiSX"
        ToolTipTitleItem15.Text = "Ruota 270°"
        ToolTipItem15.LeftIndent = 6
        ToolTipItem15.Text = "Ruota di 90° in senso antiorario"
        SuperToolTip8.Items.Add(ToolTipTitleItem15)
        SuperToolTip8.Items.Add(ToolTipItem15)
        Me.bbiSX.SuperTip = SuperToolTip8
        '
        'bbiDX
        '
        Me.bbiDX.Caption = "DX"
        Me.bbiDX.Id = 7
        Me.bbiDX.ImageOptions.ImageIndex = 5
        Me.bbiDX.ImageOptions.ImageUri.Uri = "pdf%20viewer/rotateclockwise;Svg"
        Me.bbiDX.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiDX.ItemShortcut = New DevExpress.XtraBars.BarShortcut(CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.OemPeriod), System.Windows.Forms.Keys))
        Me.bbiDX.Name = "bbiDX"
        ToolTipTitleItem5.Text = "Ruota 90°"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Ruota di 90° in senso orario"
        SuperToolTip2.Items.Add(ToolTipTitleItem5)
        SuperToolTip2.Items.Add(ToolTipItem5)
        Me.bbiDX.SuperTip = SuperToolTip2
        '
        'bbiEsc
        '
        Me.bbiEsc.Caption = "Esc"
        Me.bbiEsc.Id = 10
        Me.bbiEsc.ImageOptions.ImageUri.Uri = "richedit/clearheaderandfooter"
        Me.bbiEsc.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiEsc.Name = "bbiEsc"
        ToolTipTitleItem7.Text = "Esci"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Esce dal viewer"
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.bbiEsc.SuperTip = SuperToolTip7
        '
        'bbiEdit
        '
        Me.bbiEdit.Caption = "Edit"
        Me.bbiEdit.Id = 11
        Me.bbiEdit.ImageOptions.ImageUri.Uri = "icon%20builder/actions_edit;Svg"
        Me.bbiEdit.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.bbiEdit.Name = "bbiEdit"
        ToolTipTitleItem17.Text = "Edit"
        ToolTipItem17.LeftIndent = 6
        ToolTipItem17.Text = "Permette di modificare l'immagine corrente con l'editor impostato."
        SuperToolTip9.Items.Add(ToolTipTitleItem17)
        SuperToolTip9.Items.Add(ToolTipItem17)
        Me.bbiEdit.SuperTip = SuperToolTip9
        '
        'bbiSwitch
        '
        Me.bbiSwitch.Caption = "Switch"
        Me.bbiSwitch.DropDownEnabled = False
        Me.bbiSwitch.Id = 13
        Me.bbiSwitch.ImageOptions.ImageIndex = 0
        Me.bbiSwitch.Name = "bbiSwitch"
        ToolTipTitleItem2.Text = "Originale/Alternativo"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Alterna la visione tra disegno originale e alternativo"
        SuperToolTip10.Items.Add(ToolTipTitleItem2)
        SuperToolTip10.Items.Add(ToolTipItem2)
        Me.bbiSwitch.SuperTip = SuperToolTip10
        '
        'bsiImpostazioni
        '
        Me.bsiImpostazioni.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bsiImpostazioni.Caption = "Impostazioni"
        Me.bsiImpostazioni.Id = 14
        Me.bsiImpostazioni.Name = "bsiImpostazioni"
        ToolTipTitleItem19.Text = "Impostazioni"
        ToolTipItem19.LeftIndent = 6
        ToolTipItem19.Text = "Modifica le impostazioni del visualizzatore"
        SuperToolTip11.Items.Add(ToolTipTitleItem19)
        SuperToolTip11.Items.Add(ToolTipItem19)
        Me.bsiImpostazioni.SuperTip = SuperToolTip11
        '
        'BarStaticItem1
        '
        Me.BarStaticItem1.Id = 15
        Me.BarStaticItem1.Name = "BarStaticItem1"
        '
        'RepositoryItemTrackBar1
        '
        Me.RepositoryItemTrackBar1.LargeChange = 1
        Me.RepositoryItemTrackBar1.Maximum = 1
        Me.RepositoryItemTrackBar1.Name = "RepositoryItemTrackBar1"
        Me.RepositoryItemTrackBar1.ShowValueToolTip = True
        '
        'GdViewer1
        '
        Me.GdViewer1.AllowDropFile = False
        Me.GdViewer1.AnimateGIF = False
        Me.GdViewer1.AnnotationDropShadow = False
        Me.GdViewer1.AnnotationResizeRotateHandlesColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.GdViewer1.AnnotationResizeRotateHandlesScale = 1.0!
        Me.GdViewer1.AnnotationSelectionLineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GdViewer1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.GdViewer1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.GdViewer1.BackColor = System.Drawing.Color.Black
        Me.GdViewer1.BackgroundImage = Nothing
        Me.GdViewer1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.GdViewer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GdViewer1.ContinuousViewMode = True
        Me.GdViewer1.Cursor = System.Windows.Forms.Cursors.Default
        Me.GdViewer1.DisplayQuality = CType(2, GdPicture14.DisplayQuality)
        Me.GdViewer1.DisplayQualityAuto = False
        Me.GdViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GdViewer1.DocumentAlignment = CType(2, GdPicture14.ViewerDocumentAlignment)
        Me.GdViewer1.DocumentPosition = CType(2, GdPicture14.ViewerDocumentPosition)
        Me.GdViewer1.DrawPageBorders = True
        Me.GdViewer1.EnableDeferredPainting = True
        Me.GdViewer1.EnabledProgressBar = True
        Me.GdViewer1.EnableICM = False
        Me.GdViewer1.EnableMenu = True
        Me.GdViewer1.EnableMouseWheel = True
        Me.GdViewer1.EnableTextSelection = True
        Me.GdViewer1.ForceScrollBars = True
        Me.GdViewer1.ForceTemporaryMode = False
        Me.GdViewer1.ForeColor = System.Drawing.Color.Black
        Me.GdViewer1.Gamma = 1.0!
        Me.GdViewer1.HQAnnotationRendering = False
        Me.GdViewer1.IgnoreDocumentResolution = False
        Me.GdViewer1.KeepDocumentPosition = False
        Me.GdViewer1.Location = New System.Drawing.Point(0, 36)
        Me.GdViewer1.LockViewer = False
        Me.GdViewer1.MagnifierHeight = 90
        Me.GdViewer1.MagnifierWidth = 160
        Me.GdViewer1.MagnifierZoomX = 3.0!
        Me.GdViewer1.MagnifierZoomY = 3.0!
        Me.GdViewer1.MouseButtonForMouseMode = CType(1, GdPicture14.MouseButton)
        Me.GdViewer1.MouseMode = CType(2, GdPicture14.ViewerMouseMode)
        Me.GdViewer1.MouseWheelMode = CType(0, GdPicture14.ViewerMouseWheelMode)
        Me.GdViewer1.Name = "GdViewer1"
        Me.GdViewer1.PageBordersColor = System.Drawing.Color.Black
        Me.GdViewer1.PageBordersPenSize = 1
        Me.GdViewer1.PageDisplayMode = CType(1, GdPicture14.PageDisplayMode)
        Me.GdViewer1.PdfDisplayFormField = False
        Me.GdViewer1.PdfEnableFileLinks = True
        Me.GdViewer1.PdfEnableLinks = False
        Me.GdViewer1.PdfIncreaseTextContrast = False
        Me.GdViewer1.PdfRasterizerEngine = CType(65535, GdPicture14.PdfRasterizerEngine)
        Me.GdViewer1.PdfShowDialogForPassword = False
        Me.GdViewer1.PdfShowOpenFileDialogForDecryption = True
        Me.GdViewer1.PdfVerifyDigitalCertificates = False
        Me.GdViewer1.RectBorderColor = System.Drawing.Color.Black
        Me.GdViewer1.RectBorderSize = 1
        Me.GdViewer1.RectIsEditable = True
        Me.GdViewer1.RegionsAreEditable = True
        Me.GdViewer1.RenderGdPictureAnnots = True
        Me.GdViewer1.ScrollBars = True
        Me.GdViewer1.ScrollLargeChange = CType(50, Short)
        Me.GdViewer1.ScrollSmallChange = CType(1, Short)
        Me.GdViewer1.SilentMode = True
        Me.GdViewer1.Size = New System.Drawing.Size(954, 538)
        Me.GdViewer1.TabIndex = 4
        Me.GdViewer1.ViewRotation = System.Drawing.RotateFlipType.RotateNoneFlipNone
        Me.GdViewer1.Zoom = 0.001R
        Me.GdViewer1.ZoomCenterAtMousePosition = True
        Me.GdViewer1.ZoomMode = CType(2, GdPicture14.ViewerZoomMode)
        Me.GdViewer1.ZoomStep = 25
        '
        'uscVisualizzaImmagine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GdViewer1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "uscVisualizzaImmagine"
        Me.Size = New System.Drawing.Size(954, 574)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
End Namespace
