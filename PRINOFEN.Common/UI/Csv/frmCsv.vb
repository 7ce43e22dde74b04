Imports DevExpress.Data
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports PRINOFEN.Common.Servizi

Namespace UI.Csv
Friend Class frmCsv
    Inherits XtraForm
    Private _pathLayout As String = ""
    Private _originaLayout As String = ""
    Private _defaultLayout As String = ""
    Private _Error As Boolean = False
    Private _FileLayoutCorrente As String = String.Empty

    Private _AbilitaSelezione As Boolean
    Private _RigheSelezionate As IList(Of DataRowView) = New List(Of DataRowView)

    Private _fileRighePreselezionate As String = String.Empty
    Private _ColonneChiaveSelezione As String()

    Private _ModalitaSelezione As EnModalitaSelezione = EnModalitaSelezione.None

    Enum EnModalitaSelezione
        None
        RigaSingola
        RigaMultipla
    End Enum

    Public Sub New(frmTitle As String, fileCsv As String, pathLayout As String, id As String, abilitaSelezione As Boolean, modalitaSelezione As EnModalitaSelezione)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _AbilitaSelezione = abilitaSelezione
        _ModalitaSelezione = modalitaSelezione

        ' The title shows the caller's text followed by a fixed version label, separated by spaces
        ' and a dash.
        Me.Text = String.Format("{0}  -  Ver.{1}", frmTitle, "1.0.0.17")


        ' The layout folder comes from ServiziCsv using the caller's path and id. Original.xml and
        ' Default.xml inside it are the two reserved layout files that the rest of the form treats
        ' specially.
        _pathLayout = ServiziCsv.GetPathLayout(pathLayout, id)
        _originaLayout = _pathLayout & "\Original.xml"
        _defaultLayout = _pathLayout & "\Default.xml"

        Dim dt As DataTable = Nothing
        Try
            ' The handler is attached before parsing so that any error the CSV reader raises
            ' through this event reaches ErroreCsvManualHandler. That handler sets _Error, which
            ' blocks the grid setup below. The handler stays attached until FormClosed detaches
            ' it.
            AddHandler PRINOFEN.Common.Servizi.ServiziCsv.ErroreCsvManual, AddressOf ErroreCsvManualHandler
            dt = ServiziCsv.GetDataFromCsv(fileCsv, False, ";")
        Catch exx As Exception
            ' If parsing throws, the handler is detached and dt stays Nothing, so the form opens
            ' with an empty, unbound grid.
            RemoveHandler PRINOFEN.Common.Servizi.ServiziCsv.ErroreCsvManual, AddressOf ErroreCsvManualHandler
        End Try

        SetSkin()

        ' The grid is populated only when data was read and no parse error was reported. Otherwise
        ' none of the layout files are touched.
        If dt IsNot Nothing AndAlso Not _Error Then

            ' The binding source keeps the DataTable so that AddNewColumn, RemoveOldColumn and
            ' EffettuaPreselezione can reach the current CSV columns and rows later.
            bdsRighe.DataSource = dt

            gridCsv.DataSource = dt

            CreaDirectoryLayoutSeNonEsiste()
            gvCsv.BestFitColumns()

            ImpostaFormattazioneColonne()

            ' The order matters here. Original.xml is written after best-fit and numeric
            ' formatting so that it captures them. The combo is filled after that file exists so
            ' "Original" is listed. Default.xml is then applied on top if present.
            SaveOriginalLayout()
            PopolaCboLayout()
            CaricaLayoutPredefinito()

            ' Selection options are applied last because each layout load can overwrite them.
            SetSelezioneMultipla()

        End If
    End Sub
    ''' <summary>
    ''' The key columns and preselection file are stored after the main constructor has run. This
    ''' works because they are read only in the Load handler, when the form is shown.
    ''' </summary>
    Public Sub New(frmTitle As String, fileCsv As String, pathLayout As String, id As String, abilitaSelezione As Boolean, modalitaSelezione As EnModalitaSelezione, fileRigheSelezionate As String, colonneRChiaveSelezione As String())
        Me.New(frmTitle, fileCsv, pathLayout, id, abilitaSelezione, modalitaSelezione)
        _fileRighePreselezionate = fileRigheSelezionate
        _ColonneChiaveSelezione = colonneRChiaveSelezione
    End Sub

    Private Sub frmCsv_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This is a global DevExpress setting, so it also changes the filter popup style for every
        ' other grid in the process.
        WindowsFormsSettings.ColumnFilterPopupMode = ColumnFilterPopupMode.Classic
        LoadFormSettings()

        If Not String.IsNullOrWhiteSpace(_fileRighePreselezionate) AndAlso _ColonneChiaveSelezione IsNot Nothing AndAlso _ColonneChiaveSelezione.Length > 0 Then
            EffettuaPreselezione()
        End If
    End Sub

    Private Sub SetSkin()
        ' The bonus skin library is registered before a skin name is assigned. The skin is set on
        ' the default look-and-feel, so it applies application-wide, not just to this form.
        DevExpress.UserSkins.BonusSkins.Register()
        UserLookAndFeel.Default.SkinName = "Money Twins"

    End Sub
    Private Sub ImpostaFormattazioneColonne()
        For Each c As GridColumn In Me.gvCsv.Columns
            ' Only Decimal columns get the "N" format. For example, 1234.5 shows as "1,234.50"
            ' under an en-US culture. Columns of other types keep their default display.
            If c.ColumnType Is GetType(Decimal) Then
                c.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                c.DisplayFormat.FormatString = "N"
            End If
        Next
    End Sub
    ''' <summary>
    ''' The property returns a new array copied from the list. It is empty until ConfermaSelezione
    ''' has run, so callers read it after the form closes.
    ''' </summary>
    Public ReadOnly Property RigheSelezionate As DataRowView()
        Get
            Dim ret As DataRowView() = _RigheSelezionate.ToArray
            Return ret
        End Get
    End Property


    Private Sub SetSelezioneMultipla()

        ' Both flags are tested with a non-short-circuit And. Selection mode is active only when
        ' selection is enabled and a mode other than None was given.
        If _AbilitaSelezione And _ModalitaSelezione <> EnModalitaSelezione.None Then

            ' The view is made editable while every column is set non-editable, so cell values
            ' cannot be changed.
            gvCsv.OptionsBehavior.Editable = True
            For Each c As GridColumn In Me.gvCsv.Columns
                c.OptionsColumn.AllowEdit = False
            Next
            bbiConfermaSelezione.Visibility = BarItemVisibility.Always
            Select Case _ModalitaSelezione
                Case EnModalitaSelezione.RigaSingola
                    Me.gvCsv.OptionsSelection.MultiSelect = False
                    Me.gvCsv.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect

                Case EnModalitaSelezione.RigaMultipla
                    Me.gvCsv.OptionsSelection.MultiSelect = True
                    ' Multiple selection uses a check-box selector column. Single selection uses
                    ' plain row selection.
                    Me.gvCsv.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
            End Select


        Else
            ' When selection is off, rows can still be multi-selected (for example, to copy them),
            ' but the confirm button is hidden.
            gvCsv.OptionsBehavior.Editable = False
            Me.gvCsv.OptionsSelection.MultiSelect = True
            Me.gvCsv.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
            bbiConfermaSelezione.Visibility = BarItemVisibility.Never
        End If
    End Sub
    Public Sub SetLinkColumns()
        For Each c As GridColumn In Me.gvCsv.Columns
            SetLinkColumn(c)
        Next
    End Sub

    Public Sub SetLinkColumn(Col As GridColumn)
        ' The match is case-insensitive. A field named "WebLink" or "link_doc" gets a single-click
        ' hyperlink editor, which gvCsv_MouseDown then opens.
        If Col.FieldName.ToUpper.Contains("LINK") Then
            Dim riHyperlink As New RepositoryItemHyperLinkEdit
            riHyperlink.SingleClick = True
            Col.ColumnEdit = riHyperlink
        End If
    End Sub

    Private Sub ErroreCsvManualHandler(errori As String)

        ' GetTempFileName creates an empty temp file, and appending ".txt" gives a new path. The
        ' error text is written there and opened with whatever program the shell associates with
        ' .txt.
        Dim fileOut As String = System.IO.Path.GetTempFileName() & ".txt"
        System.IO.File.WriteAllText(fileOut, errori)
        Process.Start(fileOut)

        ' This flag is read by the constructor right after GetDataFromCsv returns, and it prevents
        ' binding the data.
        _Error = True
    End Sub

    Private Sub AddExpressionMenu()
        Dim cols As IList = Me.gvCsv.Columns
        For Each c As GridColumn In cols
            ' Only unbound (expression) columns get the expression editor in their header menu.
            ' Bound CSV columns are left unchanged.
            If c.UnboundType <> UnboundColumnType.Bound Then
                c.ShowUnboundExpressionMenu = True
            End If
        Next c
    End Sub

    Private Sub GridControl1_EmbeddedNavigator_ButtonClick(ByVal sender As Object, ByVal e As NavigatorButtonClickEventArgs) Handles gridCsv.EmbeddedNavigator.ButtonClick

        ' Standard navigator buttons keep their default behavior. Only custom buttons are
        ' dispatched, identified by the string in their Tag.
        If e.Button.ButtonType <> NavigatorButtonType.Custom Then
            Return
        End If

        Select Case e.Button.Tag.ToString
            Case "ExcelExport"
                EsportaExcel(False)
            Case "ExcelExportDA"
                EsportaExcel(True)
            Case "Print"
                PrintPreview()
            Case "Help"
                HelpOnline()
        End Select


    End Sub

    Private Shared Sub HelpOnline()

    End Sub

    Private Sub PrintPreview()
        If (Not gridCsv.IsPrintingAvailable) Then
            XtraMessageBox.Show("The 'DevExpress.XtraPrinting.v*.dll' is not found.", "Error")
            Return
        End If

        gridCsv.ShowPrintPreview()

    End Sub


    ''' <summary>
    ''' DefaultExportType is a static DevExpress setting. The choice made here stays in force for
    ''' any later export in the application until it is set again.
    ''' </summary>
    Private Sub EsportaExcel(dataAware As Boolean)
        Me.Cursor = Cursors.WaitCursor

        Try
            If dataAware Then
                DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.DataAware
            Else
                DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.WYSIWYG
            End If
            PRINOFEN.Common.UI.Utils.DevExpressHelper.EsportaExcel(gvCsv)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.Description, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub bbiAggiungi_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiAggiungi.ItemClick
        AddUnboundColumn()
    End Sub

    Private Sub AddUnboundColumn()
        ' The add-column dialog receives the view. The column it returns carries the desired
        ' visible position in SortIndex, which is applied once the column is in the collection.
        Dim f As New frmAddColumn(Me.gvCsv)
        f.ShowDialog()
        If f.DialogResult = DialogResult.OK Then

            Dim nc As GridColumn = f.getColonna
            If nc IsNot Nothing Then

                Me.gvCsv.Columns.Add(nc)
                Me.gvCsv.Columns.Item(nc.FieldName).VisibleIndex = nc.SortIndex

                ' The expression editor opens right away. If the user closes it with no
                ' expression, the column is removed again, so blank unbound columns never remain.
                Me.gvCsv.ShowUnboundExpressionEditor(nc)
                SetLinkColumn(nc)

                'Se l'espressione è vuota viene eliminata in automatico.
                If nc.UnboundExpression = "" Then
                    Me.gvCsv.Columns.Remove(nc)
                End If
            End If
        End If
    End Sub

    Private Sub gvCsv_MouseDown(sender As Object, e As MouseEventArgs) Handles gvCsv.MouseDown
        Dim view As GridView = CType(sender, GridView)
        ' Hit-testing is done on mouse down. A click on a hyperlink-edited cell opens the cell
        ' value through the shell with the "open" verb.
        Dim info As GridHitInfo = view.CalcHitInfo(New Point(e.X, e.Y))
        If info.InRowCell AndAlso TypeOf info.Column.ColumnEdit Is RepositoryItemHyperLinkEdit Then
            Dim pr As New Process()
            Dim url = view.GetRowCellValue(info.RowHandle, info.Column)
            ' A null cell becomes an empty file name. In that case, and for any invalid target,
            ' Start throws and the empty Catch ignores it.
            pr.StartInfo.FileName = CStr(IIf(IsNothing(url), String.Empty, url.ToString()))
            pr.StartInfo.Verb = "open"
            pr.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            Try
                pr.Start()
            Catch

            End Try
        End If
    End Sub

    Private Sub bbiElimina_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiElimina.ItemClick
        Dim f As New frmEliminaUnbound(Me.gvCsv)
        f.ShowDialog()
    End Sub

    Private Sub SaveOriginalLayout()


        ' Original.xml is overwritten every time the form opens, so it always reflects the current
        ' CSV columns, best-fit widths and formats.
        gvCsv.SaveLayoutToXml(_originaLayout, OptionsLayoutBase.FullLayout)
        Dim ar() As String = _originaLayout.Split("\"c)
        ' The bare file name is taken from the last backslash segment and ".xml" is dropped,
        ' giving "Original". Setting EditValue raises beiLayout_EditValueChanged, which loads that
        ' file.
        beiLayout.EditValue = ar(ar.Length - 1).Replace(".xml", "")


    End Sub
    Private Sub PopolaCboLayout()
        cboLayout.Items.Clear()
        ' Each XML file in the layout folder becomes a combo entry without its folder and
        ' extension. For example, "...\Layouts\Mio.xml" becomes "Mio".
        For Each fn As String In System.IO.Directory.GetFiles(_pathLayout & "\", "*.xml")
            fn = fn.Replace(_pathLayout & "\", "")
            fn = fn.Replace(".xml", "")
            cboLayout.Items.Add(fn)
        Next
    End Sub

    Private Sub CaricaLayoutPredefinito()

        Dim dar() As String = _defaultLayout.Split("\"c)
        Dim defaultFile = dar(dar.Length - 1)

        ' The caption changes to "Default" only when Default.xml exists and loads. Otherwise the
        ' grid keeps the Original layout set just before.
        If CaricaLayout(defaultFile) Then

            beiLayout.EditValue = defaultFile.Replace(".xml", "")

        End If
    End Sub
    Private Function CaricaLayout(fileName As String) As Boolean
        Dim caricaLayoutOK As Boolean
        Dim fileLayout As String = _pathLayout & "\" & fileName
        ' A missing file clears the current-layout path and returns False without changing the
        ' grid.
        If Not System.IO.File.Exists(fileLayout) Then

            _FileLayoutCorrente = String.Empty
            caricaLayoutOK = False
        Else
            Cursor = Cursors.WaitCursor

            ' A full restore replaces columns and view options. The steps after it re-apply what
            ' the stored file may not match: the current CSV columns, the hyperlink editors, the
            ' expression menus and the selection settings.
            gvCsv.RestoreLayoutFromXml(fileLayout, OptionsLayoutBase.FullLayout)
            Dim NewColumn As Boolean = AddNewColumn()
            Dim OldColumn As Boolean = RemoveOldColumn()

            ' When the CSV gained or lost columns since the layout was saved, the file is
            ' rewritten at once so that it matches the current data.
            If NewColumn Or OldColumn Then
                gvCsv.SaveLayoutToXml(fileLayout, OptionsLayoutBase.FullLayout)
            End If

            AddExpressionMenu()
            SetLinkColumns()

            gvCsv.ShowFindPanel()
            gvCsv.ExpandAllGroups()
            gvCsv.OptionsCustomization.CustomizationFormSearchBoxVisible = True
            SetSelezioneMultipla()

            Cursor = Cursors.Default

            ' The full path is recorded so that Salva can later overwrite this same file.
            _FileLayoutCorrente = fileLayout
            caricaLayoutOK = True
        End If
        Return caricaLayoutOK
    End Function
    Private Function AddNewColumn() As Boolean

        Dim dt As DataTable = CType(bdsRighe.DataSource, DataTable)
        Dim ClonaNuovaColonna As Boolean = False

        For Each ds As DataColumn In dt.Columns
            ' Caption is used as the field name. For a DataTable column it equals ColumnName
            ' unless a caption was set.
            Dim sCol As String = ds.Caption
            If gvCsv.Columns.ColumnByFieldName(sCol) Is Nothing Then
                Dim gcNew As New GridColumn
                gcNew.Name = "col" & sCol
                gcNew.FieldName = sCol
                ' A new CSV column is appended at the end and kept hidden, so a stored layout
                ' shows the same visible columns as before. The user can unhide the new column
                ' from the customization form.
                gcNew.VisibleIndex = gvCsv.Columns.Count

                gcNew.Visible = False
                gvCsv.Columns.Add(gcNew)

                SetLinkColumn(gcNew)

                ClonaNuovaColonna = True
            End If
        Next

        Return ClonaNuovaColonna
    End Function
    Private Function RemoveOldColumn() As Boolean
        Dim dt As DataTable = CType(bdsRighe.DataSource, DataTable)

        ' The loop runs from the last index down to zero, so removing a column does not shift the
        ' indexes still to be visited.
        Dim maxRemove As Integer = gvCsv.Columns.Count - 1
        Dim Removed As Boolean = False

        '-----Cancello le colonne eliminate dal file di origine------
        For i = maxRemove To 0 Step -1
            ' Only bound columns are checked against the data. Unbound expression columns have no
            ' DataTable column and are always kept.
            If gvCsv.Columns(i).UnboundType = DevExpress.Data.UnboundColumnType.Bound Then
                If Not dt.Columns.Contains(gvCsv.Columns(i).FieldName) Then
                    gvCsv.Columns.Remove(gvCsv.Columns(i))
                    Removed = True
                End If
            End If
        Next

        Return Removed
    End Function
    Private Sub Salva()

        ' The current path is compared with Original.xml both with and without its extension,
        ' ignoring case. A match is treated as "no layout", so Save asks for a new name instead of
        ' overwriting Original.
        If _FileLayoutCorrente.ToUpper = _originaLayout.ToUpper Or _FileLayoutCorrente.ToUpper = _originaLayout.Replace(".xml", "").ToUpper() Then
            _FileLayoutCorrente = String.Empty
        End If

        If String.IsNullOrWhiteSpace(_FileLayoutCorrente) Then
            'non è un layout, si chiede salva con nome
            SalvaLayoutConNome()
        Else
            If IO.File.Exists(_FileLayoutCorrente) Then
                ' The default button is No. Saving over the current layout needs an explicit Yes,
                ' and the old file is deleted before the new one is written.
                If XtraMessageBox.Show("Si desidera aggiornare il layout corrente? ", "Salva layout", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    IO.File.Delete(_FileLayoutCorrente)
                    gvCsv.SaveLayoutToXml(_FileLayoutCorrente, OptionsLayoutBase.FullLayout)
                Else
                    Exit Sub
                End If
            Else
                ' This branch handles a layout whose file has vanished since it was loaded. The
                ' folder is recreated, the file is written again and the combo is refreshed.
                CreaDirectoryLayoutSeNonEsiste()
                gvCsv.SaveLayoutToXml(_FileLayoutCorrente, OptionsLayoutBase.FullLayout)

                PopolaCboLayout()
                beiLayout.EditValue = _FileLayoutCorrente.Substring(_FileLayoutCorrente.LastIndexOf("\")).Replace(".xml", "")

            End If
        End If
    End Sub

    Private Sub SalvaLayoutConNome()

        Dim f As New frmSalva
        f.ShowDialog()
        If f.DialogResult = DialogResult.OK Then
            Dim fileName As String = f.getFileName
            Dim ar() As String = _originaLayout.Split("\"c)

            ' The reserved name is rejected in either form, "Original" or "Original.xml", ignoring
            ' case, so the save-as dialog cannot replace the baseline layout.
            If fileName.ToUpper = ar(ar.Length - 1).ToUpper Or fileName.ToUpper = ar(ar.Length - 1).Replace(".xml", "").ToUpper Then
                XtraMessageBox.Show("Impossibile salvare un layout con questo nome", "Impossibile salvare", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                Exit Sub
            End If

            ' Only the exact lower-case ".xml" ending is recognised. Any other name gets ".xml"
            ' appended.
            If Not fileName.EndsWith(".xml") Then
                fileName = fileName & ".xml"
            End If

            Dim fn = _pathLayout & "\" & fileName

            If System.IO.File.Exists(fn) Then
                Dim res As DialogResult = XtraMessageBox.Show("Il file è già esistente, si desidera sovrascrivere? ", "Salva con nome", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If res = DialogResult.Yes Then
                    IO.File.Delete(fn)
                    gvCsv.SaveLayoutToXml(fn, OptionsLayoutBase.FullLayout)
                Else
                    Exit Sub
                End If
            Else
                CreaDirectoryLayoutSeNonEsiste()
                gvCsv.SaveLayoutToXml(fn, OptionsLayoutBase.FullLayout)

            End If
            ' Setting EditValue triggers a reload of the file just written, so the grid and
            ' _FileLayoutCorrente then point to the saved layout.
            beiLayout.EditValue = fileName.Replace(".xml", "")
        End If
    End Sub
    Private Sub EliminaLayout()

        Dim ar() As String = _originaLayout.Split("\"c)
        Dim name As String = ar(ar.Length - 1).Replace(".xml", "")

        ' The check uses the displayed name. The Original layout can never be deleted from this
        ' dialog.
        If beiLayout.EditValue.ToString() = name Then
            XtraMessageBox.Show("Impossibile eliminare il layout Originale", "Impossibile eliminare", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim res As DialogResult = XtraMessageBox.Show("Si desidera realmente eliminare il layout corrente?", "Elimina layout", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If res = DialogResult.Yes Then
            Dim fn = _pathLayout & "\" & beiLayout.EditValue.ToString & ".xml"
            If System.IO.File.Exists(fn) Then
                System.IO.File.Delete(fn)
            End If
            PopolaCboLayout()
            ' After deletion the grid falls back to Default if that file still exists, otherwise
            ' to Original. Deleting Default itself therefore falls back to Original.
            If System.IO.File.Exists(_defaultLayout) Then
                SetDefaultLayout()
            Else
                SetOriginalLayout()
            End If

        End If

    End Sub
    Private Sub beiLayout_EditValueChanged(sender As Object, e As EventArgs) Handles beiLayout.EditValueChanged
        ' The combo holds bare names, so ".xml" is added back. An unknown name makes CaricaLayout
        ' return False and the grid stays as it was.
        CaricaLayout(beiLayout.EditValue.ToString() & ".xml")
    End Sub

    Public Function CreaDirectoryLayoutSeNonEsiste() As Boolean

        If Not IO.Directory.Exists(_pathLayout) Then
            IO.Directory.CreateDirectory(_pathLayout)
        End If

    End Function
    Private Sub ResetLayout()

        SetOriginalLayout()

    End Sub

    Private Sub SetOriginalLayout()

        '----Carica il layout originale  
        Dim ar() As String = _originaLayout.Split("\"c)
        Dim name As String = ar(ar.Length - 1)
        ' CaricaLayout sets _FileLayoutCorrente to the Original path. It is cleared afterwards, so
        ' a later Save asks for a new name rather than writing over Original.
        CaricaLayout(name)
        beiLayout.EditValue = name.Replace(".xml", "")
        _FileLayoutCorrente = String.Empty
    End Sub
    Private Sub SetCurrentLayoutAsDefault()

        ' The current grid state, including unsaved changes, replaces Default.xml. The callers
        ' refresh the combo afterwards so the entry appears.
        If System.IO.File.Exists(_defaultLayout) Then
            System.IO.File.Delete(_defaultLayout)
        End If
        '-----Salva il layout attuale come predefinito
        gvCsv.SaveLayoutToXml(_defaultLayout, OptionsLayoutBase.FullLayout)
        SetDefaultLayout()
    End Sub
    Private Sub SetDefaultLayout()

        Dim ar() As String = _defaultLayout.Split("\"c)
        Dim name As String = ar(ar.Length - 1)
        ' Changing EditValue makes beiLayout_EditValueChanged load Default.xml, which also records
        ' it as the current layout.
        beiLayout.EditValue = name.Replace(".xml", "")

    End Sub
    Private Sub bbiReset_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiReset.ItemClick

        ResetLayout()
    End Sub

    Private Sub bbiDefault_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiDefault.ItemClick
        SetCurrentLayoutAsDefault()
        PopolaCboLayout()
    End Sub

    Private Sub bbiAggiorna_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiAggiorna.ItemClick
        Salva()
    End Sub

    Private Sub bbiSaveAs_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiSaveAs.ItemClick
        SalvaLayoutConNome()
        PopolaCboLayout()
    End Sub

    Private Sub bbiEliminaLayout_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiEliminaLayout.ItemClick
        EliminaLayout()
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        HelpOnline()
    End Sub

#Region "gestione delle colonne bloccate"
    Private Sub gvMain_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles gvCsv.PopupMenuShowing
        Select Case e.MenuType
            Case GridMenuType.Column
                Dim vcMenu As GridViewColumnMenu = CType(e.Menu, GridViewColumnMenu)
                If vcMenu.Column IsNot Nothing Then


                    ' Three check items are added to the column header menu: unfix, fix left and
                    ' fix right. The item matching the column's current Fixed state is shown
                    ' checked.
                    Dim mnuItem As DXMenuItem = CreateCheckItem("Sblocca", vcMenu.Column, FixedStyle.None, ImageList1.Images(21))
                    mnuItem.BeginGroup = True
                    vcMenu.Items.Add(mnuItem)
                    vcMenu.Items.Add(CreateCheckItem("Blocca a sinistra", vcMenu.Column, FixedStyle.Left, ImageList1.Images(22)))
                    vcMenu.Items.Add(CreateCheckItem("Blocca a destra", vcMenu.Column, FixedStyle.Right, ImageList1.Images(23)))

                End If
            Case GridMenuType.Group
                Dim val As String = String.Empty
                Dim img As Image
                ' The caption and icon of the group menu item reflect the current footer mode, so
                ' the same item shows or hides the group totals.
                If gvCsv.OptionsView.GroupFooterShowMode <> GroupFooterShowMode.VisibleAlways Then
                    val = "Mostra totali di gruppo"
                    img = ImageList1.Images(20)
                Else
                    val = "Nascondi totali di gruppo"
                    img = ImageList1.Images(19)
                End If
                Dim grpItem As New DXMenuItem(val, New EventHandler(AddressOf Me.ItemClick), img)
                grpItem.BeginGroup = True
                e.Menu.Items.Add(grpItem)
        End Select

    End Sub

    ''' <summary>
    ''' This class is stored in each menu item's Tag, so the shared click handler knows which column
    ''' to change and which fixed style to apply.
    ''' </summary>
    Public Class MenuInfo
        Public Style As FixedStyle
        Public Column As GridColumn
        Public Sub New(ByVal column As GridColumn, ByVal style As FixedStyle)
            Me.Column = column
            Me.Style = style
        End Sub
    End Class


    ''' <summary>
    ''' The group footer toggles between always visible and visible only for expanded groups.
    ''' </summary>
    Sub ItemClick(ByVal sender As Object, ByVal e As EventArgs)
        If Me.gvCsv.OptionsView.GroupFooterShowMode <> GroupFooterShowMode.VisibleAlways Then
            Me.gvCsv.OptionsView.GroupFooterShowMode = GroupFooterShowMode.VisibleAlways
        Else
            Me.gvCsv.OptionsView.GroupFooterShowMode = GroupFooterShowMode.VisibleIfExpanded
        End If
    End Sub


    Private Sub bbiConfermaSelezione_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiConfermaSelezione.ItemClick
        ConfermaSelezione()
    End Sub
    Private Sub ConfermaSelezione()
        ' With no selected rows, a warning is shown and the form stays open.
        If Me.gvCsv.SelectedRowsCount = 0 Then
            XtraMessageBox.Show("Non è stato selezionato nessun elemento.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' The list is rebuilt from scratch on every confirm. Group-row handles are skipped
            ' with IsDataRow, so only DataRowView items are collected before the form closes.
            _RigheSelezionate = New List(Of DataRowView)
            Dim r As DataRowView
            For Each n As Integer In Me.gvCsv.GetSelectedRows
                If gvCsv.IsDataRow(n) Then
                    r = CType(gvCsv.GetRow(n), DataRowView)
                    _RigheSelezionate.Add(r)
                End If
            Next
            Me.Close()
        End If
    End Sub

#End Region


    Private Sub EffettuaPreselezione()
        ' Preselection runs only when selection is enabled and the preselection file exists on
        ' disk. Its rows are read with the same semicolon separator as the main CSV.
        If Not _AbilitaSelezione OrElse String.IsNullOrWhiteSpace(_fileRighePreselezionate) OrElse Not System.IO.File.Exists(_fileRighePreselezionate) Then Exit Sub

        Dim dtInput As DataTable = ServiziCsv.GetDataFromCsv(_fileRighePreselezionate, False, ";")
        If dtInput Is Nothing OrElse dtInput.Rows.Count = 0 OrElse _ColonneChiaveSelezione Is Nothing OrElse Not _ColonneChiaveSelezione.Any Then Exit Sub

        Dim dt As DataTable = CType(bdsRighe.DataSource, DataTable)

        For Each col In _ColonneChiaveSelezione
            ' A missing key column is reported but does not stop the loop. Reading that column in
            ' the filter below would then throw, and the Catch reports it.
            If Not dtInput.Columns.Contains(col) Then MessageBox.Show("Colonna " & col & " non trovata nel file dei dati selezionati")
            If Not dt.Columns.Contains(col) Then MessageBox.Show("Colonna " & col & " non trovata nel file dei dati della griglia")
        Next


        ' The rows are copied into a list so that IndexOf can give each matching row's position in
        ' the DataTable, which GetRowHandle converts to the view's row handle.
        Dim rows As New List(Of DataRow)
        For Each r As DataRow In dt.Rows
            rows.Add(r)
        Next

        Dim selectedRows As IEnumerable(Of DataRow) = New List(Of DataRow)

        Try
            For Each r As DataRow In dtInput.Rows
                selectedRows = rows
                For Each col In _ColonneChiaveSelezione
                    Dim rinput As DataRow = r
                    ' The filters are chained and evaluated lazily, so a grid row is selected only
                    ' if every key column matches as a string. For example, with keys
                    ' {"ID","Anno"} and an input row ID=7, Anno=2020, only grid rows with both "7"
                    ' and "2020" are selected. The input row is copied into rinput so each lambda
                    ' compares against this row.
                    selectedRows = selectedRows.Where(Function(rr) rr(col).ToString() = rinput(col).ToString())
                Next

                For Each rrrr In selectedRows
                    gvCsv.SelectRow(gvCsv.GetRowHandle(rows.IndexOf(rrrr)))
                Next
            Next

        Catch ex As Exception
            MessageBox.Show("Errore caricamento preselezione" & vbCrLf + vbCrLf + ex.ToString, "Caricamento preselezione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Form Layout"

    Private Sub frmCsv_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' ErroreCsvManual is accessed through the type, so the handler is removed here. Otherwise
        ' the event would keep referencing this closed form.
        RemoveHandler PRINOFEN.Common.Servizi.ServiziCsv.ErroreCsvManual, AddressOf ErroreCsvManualHandler
        SaveFormSettings()
    End Sub
    Private Sub LoadFormSettings()
        ' The window state, location and size are read from the application settings.
        AppFX.UI.WinFormUtil.LoadFormSettings(Me, My.Settings.frmCsvWindowState, My.Settings.frmCsvLocation, My.Settings.frmCsvSize)
    End Sub
    Private Sub SaveFormSettings()
        AppFX.UI.WinFormUtil.SaveFormSettings(Me, My.Settings.frmCsvWindowState, My.Settings.frmCsvLocation, My.Settings.frmCsvSize)
        ' The settings are saved immediately so the window position survives the next start.
        My.Settings.Save()
    End Sub
#End Region


#Region "MenuUtility"

    Public Function CreateCheckItem(ByVal caption As String, ByVal column As GridColumn, ByVal style As FixedStyle, image As Image) As DXMenuCheckItem
        ' The item starts checked when the column's current Fixed value equals the style this item
        ' would apply.
        Dim res As DXMenuCheckItem = New DXMenuCheckItem(caption, column.Fixed = style, image, New EventHandler(AddressOf OnFixedClick))
        res.Tag = New MenuInfo(column, style)
        Return res
    End Function

    Public Sub OnFixedClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim res As MenuInfo = CType((CType(sender, DXMenuItem)).Tag, MenuInfo)
        ' A menu item with no MenuInfo tag is ignored. Otherwise the column takes the item's fixed
        ' style.
        If res Is Nothing Then Return
        res.Column.Fixed = res.Style
    End Sub

#End Region

    Private Sub gridCsv_KeyUp(sender As Object, e As KeyEventArgs) Handles gridCsv.KeyUp
        ' When selection is enabled, pressing Enter on the grid confirms the selection, just like
        ' the confirm button.
        If _AbilitaSelezione AndAlso e.KeyCode = Keys.Enter Then
            ConfermaSelezione()
        End If
    End Sub
End Class


End Namespace
