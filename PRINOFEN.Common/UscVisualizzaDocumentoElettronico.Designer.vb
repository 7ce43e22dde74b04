<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UscVisualizzaDocumentoElettronico
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        For Each Allegato In Allegati.Where(Function(aa) Not String.IsNullOrWhiteSpace(aa.NomeFileTemporaneo))
            Try
                IO.File.Delete(Allegato.NomeFileTemporaneo)
            Catch ex As Exception

            End Try
        Next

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UscVisualizzaDocumentoElettronico))
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.btnAnteprimaStampa = New DevExpress.XtraEditors.SimpleButton()
        Me.cboFoglioDiStile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblLayout = New DevExpress.XtraEditors.LabelControl()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.gcAllegati = New DevExpress.XtraGrid.GridControl()
        Me.dtoAllegatoBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.wvAllegati = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView()
        Me.colNomeFile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEstensione = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.cboFoglioDiStile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.gcAllegati, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtoAllegatoBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wvAllegati, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.AllowWebBrowserDrop = False
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(491, 306)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        '
        'btnAnteprimaStampa
        '
        Me.btnAnteprimaStampa.ImageOptions.Image = CType(resources.GetObject("btnAnteprimaStampa.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAnteprimaStampa.Location = New System.Drawing.Point(3, 6)
        Me.btnAnteprimaStampa.Name = "btnAnteprimaStampa"
        Me.btnAnteprimaStampa.Size = New System.Drawing.Size(134, 23)
        Me.btnAnteprimaStampa.TabIndex = 1
        Me.btnAnteprimaStampa.Text = "Anteprima di stampa"
        '
        'cboFoglioDiStile
        '
        Me.cboFoglioDiStile.Location = New System.Drawing.Point(210, 8)
        Me.cboFoglioDiStile.Name = "cboFoglioDiStile"
        Me.cboFoglioDiStile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboFoglioDiStile.Size = New System.Drawing.Size(284, 20)
        Me.cboFoglioDiStile.TabIndex = 2
        '
        'lblLayout
        '
        Me.lblLayout.Location = New System.Drawing.Point(143, 11)
        Me.lblLayout.Name = "lblLayout"
        Me.lblLayout.Size = New System.Drawing.Size(61, 13)
        Me.lblLayout.TabIndex = 3
        Me.lblLayout.Text = "Foglio di stile"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl1.AppearanceCaption.FontSizeDelta = 1
        Me.SplitContainerControl1.AppearanceCaption.ForeColor = System.Drawing.Color.Black
        Me.SplitContainerControl1.AppearanceCaption.Options.UseFont = True
        Me.SplitContainerControl1.AppearanceCaption.Options.UseForeColor = True
        Me.SplitContainerControl1.CaptionImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.SplitContainerControl1.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.SplitContainerControl1.CaptionLocation = DevExpress.Utils.Locations.Bottom
        Me.SplitContainerControl1.CollapsePanel = DevExpress.XtraEditors.SplitCollapsePanel.Panel2
        Me.SplitContainerControl1.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(3, 35)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.WebBrowser1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        Me.SplitContainerControl1.Panel2.AppearanceCaption.FontSizeDelta = 1
        Me.SplitContainerControl1.Panel2.AppearanceCaption.ForeColor = System.Drawing.Color.Black
        Me.SplitContainerControl1.Panel2.AppearanceCaption.Options.UseFont = True
        Me.SplitContainerControl1.Panel2.AppearanceCaption.Options.UseForeColor = True
        Me.SplitContainerControl1.Panel2.CaptionLocation = DevExpress.Utils.Locations.Bottom
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.gcAllegati)
        Me.SplitContainerControl1.Panel2.ShowCaption = True
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.ShowCaption = True
        Me.SplitContainerControl1.Size = New System.Drawing.Size(491, 409)
        Me.SplitContainerControl1.SplitterPosition = 98
        Me.SplitContainerControl1.TabIndex = 5
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'gcAllegati
        '
        Me.gcAllegati.DataSource = Me.dtoAllegatoBindingSource
        Me.gcAllegati.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcAllegati.Location = New System.Drawing.Point(0, 0)
        Me.gcAllegati.MainView = Me.wvAllegati
        Me.gcAllegati.Name = "gcAllegati"
        Me.gcAllegati.Size = New System.Drawing.Size(491, 98)
        Me.gcAllegati.TabIndex = 0
        Me.gcAllegati.Tag = "{45829021-6902-4C94-8018-73A36111F6AE}"
        Me.gcAllegati.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.wvAllegati})
        '
        'dtoAllegatoBindingSource
        '
        Me.dtoAllegatoBindingSource.DataSource = GetType(UscVisualizzaDocumentoElettronico.DtoAllegato)
        '
        'wvAllegati
        '
        Me.wvAllegati.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colNomeFile, Me.colContent, Me.colEstensione})
        Me.wvAllegati.ColumnSet.GroupColumn = Me.colEstensione
        Me.wvAllegati.ColumnSet.TextColumn = Me.colNomeFile
        Me.wvAllegati.GridControl = Me.gcAllegati
        Me.wvAllegati.GroupCount = 1
        Me.wvAllegati.Name = "wvAllegati"
        Me.wvAllegati.OptionsBehavior.Editable = False
        Me.wvAllegati.OptionsStubGlyphs.AllowStubGlyphs = DevExpress.Utils.DefaultBoolean.[True]
        Me.wvAllegati.OptionsStubGlyphs.CaseMode = DevExpress.Utils.Drawing.GlyphTextCaseMode.UpperCase
        Me.wvAllegati.OptionsStubGlyphs.LetterCount = DevExpress.Utils.Drawing.GlyphTextSymbolCount.[One]
        Me.wvAllegati.OptionsView.AllowHtmlText = True
        Me.wvAllegati.OptionsView.ShowViewCaption = True
        Me.wvAllegati.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.List
        Me.wvAllegati.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colEstensione, DevExpress.Data.ColumnSortOrder.Ascending)})
        Me.wvAllegati.Tag = "{6AEE8BBF-85BB-440D-9887-7AE60D66AF7C}"
        Me.wvAllegati.ViewCaption = "Allegati"
        '
        'colNomeFile
        '
        Me.colNomeFile.FieldName = "NomeFile"
        Me.colNomeFile.Name = "colNomeFile"
        Me.colNomeFile.Visible = True
        Me.colNomeFile.VisibleIndex = 0
        '
        'colContent
        '
        Me.colContent.Caption = "Contenuto"
        Me.colContent.FieldName = "Content"
        Me.colContent.Name = "colContent"
        Me.colContent.Visible = True
        Me.colContent.VisibleIndex = 0
        '
        'colEstensione
        '
        Me.colEstensione.Caption = "Estensione"
        Me.colEstensione.FieldName = "Estensione"
        Me.colEstensione.Name = "colEstensione"
        Me.colEstensione.Visible = True
        Me.colEstensione.VisibleIndex = 1
        '
        'UscVisualizzaDocumentoElettronico
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.lblLayout)
        Me.Controls.Add(Me.cboFoglioDiStile)
        Me.Controls.Add(Me.btnAnteprimaStampa)
        Me.Name = "UscVisualizzaDocumentoElettronico"
        Me.Size = New System.Drawing.Size(497, 447)
        CType(Me.cboFoglioDiStile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.gcAllegati, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtoAllegatoBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wvAllegati, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents btnAnteprimaStampa As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cboFoglioDiStile As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblLayout As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents gcAllegati As DevExpress.XtraGrid.GridControl
    Friend WithEvents wvAllegati As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents dtoAllegatoBindingSource As BindingSource
    Friend WithEvents colNomeFile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEstensione As DevExpress.XtraGrid.Columns.GridColumn
End Class
