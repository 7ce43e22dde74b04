Imports System.IO
Imports DevExpress.Utils.Behaviors
Imports DevExpress.Utils.Behaviors.Common
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraVerticalGrid
Imports PRINOFEN.Common.UI.Controlli
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Localization
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList
Imports DevExpress.Export

Namespace UI.Utils
    Public Class DevExpressHelper
        Private Const MAX_NUMERO_RIGHE_XLS As Integer = 65400
        Private Const MAX_NUMERO_COLONNE_XLS As Integer = 225

        ''' <summary>
        ''' Imposta le proprietà degli editor quali diversi background quando hanno il focus...
        ''' </summary>
        ''' <param name="container">Container da modificare</param>
        ''' <param name="backColorFocused">Imposta il background color delle caselle di testo</param>
        ''' <param name="enterMoveNextControl">Imposta il tab col tasto Invio</param>
        Public Shared Sub SetEditProperties(ByVal container As Control, ByVal backColorFocused As Boolean, ByVal enterMoveNextControl As Boolean)
            For Each ctrl As Control In container.Controls
                '---- background color
                If backColorFocused Then
                    Select Case True
                        Case TypeOf ctrl Is DevExpress.XtraEditors.TextEdit
                            With CType(ctrl, DevExpress.XtraEditors.TextEdit)
                                ' Read-only TextEdits leave the tab order and get no focus colour.
                                ' Editable ones get a light yellow background with black text and
                                ' are put back in the tab order.
                                If .Properties.ReadOnly Then
                                    .Properties.AppearanceFocused.Options.UseBackColor = False
                                    .TabStop = False
                                Else
                                    .Properties.AppearanceFocused.BackColor = Color.FromArgb(255, 255, 192)
                                    .Properties.AppearanceFocused.ForeColor = Color.Black
                                    .Properties.AppearanceFocused.Options.UseBackColor = True
                                    .TabStop = True
                                End If
                            End With
                    End Select
                End If
                '---- tab funziona così
                If enterMoveNextControl Then
                    ' Enter navigation is only ever switched on. Passing False leaves each
                    ' editor's current setting untouched, as backColorFocused does for colours.
                    Select Case True
                        Case TypeOf ctrl Is DevExpress.XtraEditors.TextEdit : CType(ctrl, DevExpress.XtraEditors.TextEdit).EnterMoveNextControl = True
                        Case TypeOf ctrl Is DevExpress.XtraEditors.CheckEdit : CType(ctrl, DevExpress.XtraEditors.CheckEdit).EnterMoveNextControl = True
                        Case TypeOf ctrl Is DevExpress.XtraEditors.ComboBoxEdit : CType(ctrl, DevExpress.XtraEditors.ComboBoxEdit).EnterMoveNextControl = True
                        Case TypeOf ctrl Is DevExpress.XtraEditors.LookUpEdit : CType(ctrl, DevExpress.XtraEditors.LookUpEdit).EnterMoveNextControl = True
                    End Select
                End If
                ' Recursion reaches editors nested inside panels and group controls at any depth.
                If ctrl.HasChildren Then
                    SetEditProperties(ctrl, backColorFocused, enterMoveNextControl)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Se ogni pagina anchè il separatore decimale, convertie il punto in separatore su input utente su griglia 
        ''' </summary>
        Public Shared Function ConvertiPuntoInSeparatoreDecimale(ByVal gc As DevExpress.XtraGrid.GridControl, ByVal separatoreDecimaleAzienda As Char, ByVal e As KeyPressEventArgs) As KeyPressEventArgs
            ' The dot is converted only when the separator is set and differs from '.', and only
            ' when the focused column's type name is exactly System.Decimal. Other column types
            ' keep the dot as typed. Example: with ',' as separator, typing 12.5 into a Decimal
            ' cell enters 12,5.
            If Not String.IsNullOrWhiteSpace(separatoreDecimaleAzienda) AndAlso separatoreDecimaleAzienda <> "." AndAlso separatoreDecimaleAzienda <> vbNullChar AndAlso CType(gc.FocusedView, GridView).FocusedColumn.ColumnType.ToString = "System.Decimal" Then
                If e.KeyChar.ToString = "." Then
                    e.KeyChar = separatoreDecimaleAzienda
                End If
            End If
            ' The same event args object is modified in place and also returned.
            Return e
        End Function

        ''' <summary>
        ''' Inizializza la persistenza su file dei controlli (posizioni e dimensioni)
        ''' </summary>
        ''' <param name="form">Form che sarà automaticamente salvato</param>
        ''' <param name="behaviorManager">Classe gestora dei vari behavior</param>
        ''' <remarks>Il file di persistenza sarà memorizzato in ../Temp/BrabeNex/PersistenceBehavior/FullName.xml
        ''' dove FullName sarà Form.ClassName o, se valorizzata, form.Tag</remarks>
        Public Shared Sub InitializePersistenceBehavior(ByVal form As DevExpress.XtraEditors.XtraForm, ByVal behaviorManager As BehaviorManager)
            ' Every form of the application shares this one folder under the user's temp path. The
            ' folder is created on first use.
            Dim folderPath As String = Path.Combine(Path.GetTempPath(), "BrabeNex", "PersistenceBehavior")
            If Not Directory.Exists(folderPath) Then
                Directory.CreateDirectory(folderPath)
            End If

            Dim persistence As PersistenceBehavior = behaviorManager.GetBehavior(Of PersistenceBehavior)(form)
            persistence.Properties.Storage = DevExpress.Utils.Behaviors.Common.Storage.File
            ' Only the form's own layout is stored, not the layouts of its child controls.
            persistence.Properties.StoreChildLayouts = DevExpress.Utils.DefaultBoolean.False

            ' Per avere possibilità di far restare su form gli stessi
            ' contenuti di classi diverse (implementazioni differenti dello stesso form),
            ' deve passare il Tag valorizzato.
            Dim tag As String = TryCast(CType(form, Control).Tag, String)
            ' A missing, blank or non-string Tag falls back to the form's full type name. For
            ' example, form class X in namespace A.B is saved as A.B.X.xml. Two forms sharing a
            ' Tag share one layout file.
            If String.IsNullOrWhiteSpace(tag) Then
                tag = form.GetType().FullName
            End If
            tag &= ".xml"
            persistence.Properties.Path = Path.Combine(folderPath, tag)
        End Sub

        ''' <summary>
        ''' Imposta il controllo (GridControl, BaseEdit, etc) e i controlli child in sola lettura
        ''' </summary>
        ''' <param name="container">Controllo padre e relativi child (GridControl, BaseEdit, etc.) posti in sola lettura</param>
        ''' <param name="flagReadOnly">Flag che stabilisce se il controllo verrà messo o meno in sola lettura</param>
        Public Shared Sub SetControlsReadOnly(ByVal container As Control, ByVal flagReadOnly As Boolean)
            ' The container itself is left unchanged; only its descendants, at any depth, are set.
            For Each ctrl As Control In container.Controls
                SetControlReadOnly(ctrl, flagReadOnly)
                'esegue controlli sui controlli child, se il controllo in questione ne possiede
                If ctrl.HasChildren Then
                    SetControlsReadOnly(ctrl, flagReadOnly)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Imposta i controlli in lista in sola lettura
        ''' </summary>
        ''' <param name="controlsList">Lista dei controlli da porre in sola lettura</param>
        ''' <param name="flagReadOnly">Flag che stabilisce se il controllo verrà messo o meno in sola lettura</param>
        Public Shared Sub SetControlsReadOnly(ByVal controlsList As IList(Of Control), ByVal flagReadOnly As Boolean)
            ' Only the listed controls change and their children are not visited, so a list
            ' returned by GetReadOnlyControls can be passed here as it is.
            For Each ctrl As Control In controlsList
                SetControlReadOnly(ctrl, flagReadOnly)
            Next
        End Sub
        Private Shared Sub SetControlReadOnly(ByVal c As Control, ByVal flagReadOnly As Boolean)
            Select Case True
                ' Select Case True runs only the first matching case, so the specific editor types
                ' must stay above the generic BaseEdit case. RadioGroup and ButtonEdit are both
                ' BaseEdits and would otherwise get only ReadOnly, not their extra handling.
                Case TypeOf c Is PopupBaseAutoSearchEdit
                    With CType(c, PopupBaseAutoSearchEdit)
                        .Properties.ReadOnly = flagReadOnly
                        ' The editor buttons follow the read-only flag in both directions, so
                        ' calling with False re-enables every button, including ones disabled
                        ' elsewhere.
                        For Each item As DevExpress.XtraEditors.Controls.EditorButton In CType(CType(.Properties, RepositoryItemButtonEdit).Buttons, CollectionBase)
                            item.Enabled = Not flagReadOnly
                        Next
                    End With
                Case TypeOf c Is RadioGroup
                    With CType(c, RadioGroup)
                        .Properties.ReadOnly = flagReadOnly
                        CType(c, RadioGroup).Enabled = Not flagReadOnly
                    End With
                Case TypeOf c Is ButtonEdit
                    With CType(c, ButtonEdit)
                        .Properties.ReadOnly = flagReadOnly
                        For Each item As DevExpress.XtraEditors.Controls.EditorButton In CType(.Properties.Buttons, CollectionBase)
                            item.Enabled = Not flagReadOnly
                        Next
                    End With
                Case TypeOf c Is BaseEdit
                    CType(c, BaseEdit).Properties.ReadOnly = flagReadOnly
                Case TypeOf c Is TextBox
                    CType(c, TextBox).ReadOnly = flagReadOnly
                Case TypeOf c Is CheckEdit
                    With CType(c, CheckEdit)
                        .Properties.ReadOnly = flagReadOnly
                    End With
                Case TypeOf c Is VGridControl
                    With CType(c, VGridControl)
                        .OptionsBehavior.Editable = Not flagReadOnly
                    End With
                Case TypeOf c Is DevExpress.XtraGrid.GridControl
                    AppFX.UI.XtraGridUtils.SetReadOnly(CType(c, DevExpress.XtraGrid.GridControl), flagReadOnly)
                Case TypeOf c Is DevExpress.XtraTreeList.TreeList
                    Dim tl As DevExpress.XtraTreeList.TreeList = CType(c, DevExpress.XtraTreeList.TreeList)
                    tl.OptionsBehavior.Editable = Not flagReadOnly
                    tl.OptionsBehavior.ReadOnly = flagReadOnly
                    ' se sono in readOnly, nascondo il new item row
                    If flagReadOnly Then
                        tl.OptionsView.NewItemRowPosition = DevExpress.XtraTreeList.TreeListNewItemRowPosition.None
                    End If
                Case TypeOf c Is ControlNavigator
                    With CType(c, ControlNavigator)
                        Dim buttons As ControlNavigatorButtons = .Buttons
                        buttons.Append.Enabled = Not flagReadOnly
                        buttons.Remove.Enabled = Not flagReadOnly
                        buttons.Edit.Enabled = Not flagReadOnly
                        buttons.EndEdit.Enabled = Not flagReadOnly
                        buttons.CancelEdit.Enabled = Not flagReadOnly
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Imposta il formato di un elenco di campi in un PivotGrid
        ''' </summary>
        ''' <param name="pivotFields">Elenco di campi su cui applicare la modifica</param>
        ''' <param name="numeroDecimali">Numero di decimali da visualizzare</param>
        Public Shared Sub SetNumericFormatOnPivotFields(ByRef pivotFields As PivotGridField(), ByVal numeroDecimali As Integer)
            For Each pf As PivotGridField In pivotFields
                SetNumericFormatOnPivotField(pf, numeroDecimali)
            Next
        End Sub

        ''' <summary>
        ''' Imposta il formato numerico su tutti i campi di un'aggregazione, Totali di riga e COlonna, Field, TotalValueFormat, etc.
        ''' </summary>
        ''' <param name="pivotField">PivotField da formattare</param>
        ''' <param name="numeroDecimali">Numero di decimali da visualizzare</param>
        ''' <remarks>Verrà creata una stringa di formattazione nella forma n + numeroDecimali</remarks>
        Public Shared Sub SetNumericFormatOnPivotField(ByRef pivotField As PivotGridField, ByVal numeroDecimali As Integer)
            ' Negative decimal counts are clamped to zero: 2 gives "n2" and -1 gives "n0".
            Dim formatString As String = "n" & Math.Max(numeroDecimali, 0)
            SetNumericFormatOnPivotField(pivotField, formatString)
        End Sub

        ''' <summary>
        ''' Imposta il formato numerico su tutti i campi di un'aggregazione, Totali di riga e COlonna, Field, TotalValueFormat, etc.
        ''' </summary>
        ''' <param name="pivotField">PivotField da formattare</param>
        ''' <param name="formatString">Stringa da utilizzare per la formattazione</param>
        Public Shared Sub SetNumericFormatOnPivotField(ByRef pivotField As PivotGridField, ByVal formatString As String)
            ' The same format goes to all five format slots so that cells, subtotals, grand totals
            ' and header values all show the same number of decimals.
            pivotField.CellFormat.FormatType = FormatType.Numeric
            pivotField.CellFormat.FormatString = formatString
            pivotField.GrandTotalCellFormat.FormatType = FormatType.Numeric
            pivotField.GrandTotalCellFormat.FormatString = formatString
            pivotField.TotalCellFormat.FormatType = FormatType.Numeric
            pivotField.TotalCellFormat.FormatString = formatString
            pivotField.TotalValueFormat.FormatType = FormatType.Numeric
            pivotField.TotalValueFormat.FormatString = formatString
            pivotField.ValueFormat.FormatType = FormatType.Numeric
            pivotField.ValueFormat.FormatString = formatString
        End Sub

        ''' <summary>
        ''' Raccoglie un elenco di controlli (e child) che non permettono la modifica
        ''' </summary>
        ''' <returns>Elenco dei controlli non editabili</returns>
        Public Shared Function GetReadOnlyControls(ByVal container As Control) As IList(Of Control)
            ' Only descendants of the container are examined, never the container itself. Returns
            ' an empty list when no control qualifies.
            Dim lista As IList(Of Control) = New List(Of Control)
            _GetReadOnlyControls(container, lista)
            Return lista
        End Function

        Private Shared Sub _GetReadOnlyControls(ByVal Container As Control, ByRef Lista As IList(Of Control))
            For Each c As Control In Container.Controls
                Select Case True
                    '---- RadioGroup
                    Case TypeOf c Is RadioGroup
                        ' RadioGroup is tested before BaseEdit because SetControlReadOnly both
                        ' sets ReadOnly and disables it. Either state marks it as read-only here.
                        If CType(c, RadioGroup).Properties.ReadOnly OrElse Not CType(c, RadioGroup).Enabled Then Lista.Add(c)
                    Case TypeOf c Is BaseEdit
                        If CType(c, BaseEdit).Properties.ReadOnly Then Lista.Add(c)
                    Case TypeOf c Is VGridControl
                        If Not CType(c, VGridControl).OptionsBehavior.Editable Then Lista.Add(c)
                    Case TypeOf c Is DevExpress.XtraGrid.GridControl ' quando nascosto la ReadOnly sulle view è false
                        '---- ReadOnly se almeno una view è non editabile/readonly e nessuna è editabile
                        Dim readOnlyGc As Boolean = True
                        '-- per ogni view
                        For Each View As BaseView In CType(c, DevExpress.XtraGrid.GridControl).Views
                            If TypeOf View Is ColumnView Then
                                With CType(View, DevExpress.XtraGrid.Views.Base.ColumnView).OptionsBehavior
                                    ' The grid stays editable if any column view is not ReadOnly
                                    ' or is Editable. It is listed only when every column view is
                                    ' both ReadOnly and not Editable. A grid with no column views
                                    ' keeps readOnlyGc True and is listed.
                                    If Not .ReadOnly OrElse .Editable Then readOnlyGc = False
                                End With
                            End If
                        Next
                        If readOnlyGc Then Lista.Add(c)
                    Case TypeOf c Is DevExpress.XtraTreeList.TreeList
                        With CType(c, DevExpress.XtraTreeList.TreeList).OptionsBehavior
                            If .ReadOnly OrElse Not .Editable Then Lista.Add(c)
                        End With
                End Select
                If c.HasChildren Then
                    _GetReadOnlyControls(c, Lista)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Esporta tutte le righe di una griglia in un foglio di calcolo Excel (*.xlsx)
        ''' </summary>
        ''' <param name="gridView">Griglia contenente i dati da esportare</param>
        ''' <param name="esportaHyperlink">Indica se le colonne contenenti hyperlink devono essere esportate come tali (necessario conferma)</param>
        Public Shared Sub EsportaExcel(ByVal gridView As GridView, ByVal esportaHyperlink As Boolean)
            Dim xlExportOptions As XlsxExportOptions
            Dim pathFile As String

            Try
                '-- getfilename
                pathFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
                pathFile &= ".xlsx"
                '----  export options
                xlExportOptions = New XlsxExportOptions
                'inserisce colonne con hyperlink come tali
                xlExportOptions.ExportHyperlinks = esportaHyperlink
                ' In data-aware mode, cell values are written so numbers stay numeric in Excel.
                ' Otherwise the displayed text is exported.
                If DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.DataAware Then
                    xlExportOptions.TextExportMode = TextExportMode.Value
                Else
                    xlExportOptions.TextExportMode = TextExportMode.Text
                End If

                '-- export
                gridView.ExportToXlsx(pathFile, xlExportOptions)


                ' The file opens with whatever program the shell associates with .xlsx. Under .NET
                ' Framework, Process.Start with a path uses the shell.
                Process.Start(pathFile)
            Catch ex As Exception
                ' Every failure, from export or from opening the file, ends in this message box
                ' and is not rethrown, so callers cannot tell whether the export succeeded.
                XtraMessageBox.Show(ex.Message, My.Application.Info.Description, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub
        Public Shared Sub EsportaExcel(ByVal gridView As GridView)
            EsportaExcel(gridView, False)
        End Sub
        ''' <summary>
        ''' Esporta tutte le righe di una griglia in un foglio di calcolo Excel (*.xlsx)
        ''' </summary>
        ''' <param name="pivot">Griglia contenente i dati da esportare</param>
        Public Shared Sub EsportaExcel(ByVal pivot As DevExpress.XtraPivotGrid.PivotGridControl)
            Dim pathFile As String
            Dim xlExportOptions As XlsxExportOptions


            Try
                '----  GetPathFile
                pathFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
                pathFile &= ".xlsx"
                '---- ExportOptions
                xlExportOptions = New XlsxExportOptions 'XlsxExportOptions
                xlExportOptions.ExportHyperlinks = False
                If DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.DataAware Then
                    xlExportOptions.TextExportMode = TextExportMode.Value
                Else
                    xlExportOptions.TextExportMode = TextExportMode.Text
                End If
                '----- Export
                pivot.ExportToXlsx(pathFile, xlExportOptions)

                Process.Start(pathFile)
            Catch ex As Exception
                XtraMessageBox.Show(ex.Message, My.Application.Info.Description, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Esporta un TreeList in Excel 
        ''' </summary>
        ''' <param name="tree">TreeList</param>
        Public Shared Sub EsportaExcel(tree As DevExpress.XtraTreeList.TreeList)
            Dim pathFile As String
            Dim xlExportOptions As XlsxExportOptions


            Try
                '----  GetPathFile
                pathFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
                pathFile &= ".xlsx"
                '---- ExportOptions
                xlExportOptions = New XlsxExportOptions 'XlsxExportOptions
                xlExportOptions.ExportHyperlinks = False
                If DevExpress.Export.ExportSettings.DefaultExportType = DevExpress.Export.ExportType.DataAware Then
                    xlExportOptions.TextExportMode = TextExportMode.Value
                Else
                    xlExportOptions.TextExportMode = TextExportMode.Text
                End If
                '----- Export
                tree.ExportToXlsx(pathFile, xlExportOptions)

                Process.Start(pathFile)
            Catch ex As Exception
                XtraMessageBox.Show(ex.Message, My.Application.Info.Description, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub


        ''' <summary>
        ''' Stampa in PDF una griglia
        ''' </summary>
        ''' <param name="control">Controllo da stampare</param>
        Public Shared Sub AnteprimaDiStampa(ByVal control As IPrintable)
            AnteprimaDiStampa(control, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Stampa in PDF una griglia
        ''' </summary>
        ''' <param name="control">Controllo da stampare</param>
        ''' <param name="uscLay">Layout utilizzato per riportare il nome in intestazione</param>
        Public Shared Sub AnteprimaDiStampa(ByVal control As IPrintable, ByVal uscLay As uscLayout)
            AnteprimaDiStampa(control, uscLay, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Stampa in PDF una griglia
        ''' </summary>
        ''' <param name="control">Controllo da stampare</param>
        ''' <param name="header">Elenco tag da inserire nell'intestazione</param>
        ''' <param name="footer">Elenco tag da inserire nel piè di pagina</param>
        ''' <remarks>Sono ammessi i seguenti tag:
        ''' Sinistra, centro, destra</remarks>
        Public Shared Sub AnteprimaDiStampa(ByVal control As IPrintable, ByVal uscLay As uscLayout, ByVal header() As String, ByVal footer() As String)
            Dim header1, header2, header3 As String

            If Not header Is Nothing Then
                ' Each array must hold exactly three entries for left, centre and right. An entry
                ' may be Nothing to get that slot's default, and a Nothing array gives defaults
                ' for all three.
                If header.Length <> 3 Then Throw New ArgumentException("Header: atteso un vettore di 3 stringhe (anche nulle)")
                header1 = header(0)
                header2 = header(1)
                header3 = header(2)
            Else
                header1 = Nothing
                header2 = Nothing
                header3 = Nothing
            End If

            Dim footer1, footer2, footer3 As String

            If Not footer Is Nothing Then
                If footer.Length <> 3 Then Throw New ArgumentException("Footer: atteso un vettore di 3 stringhe (anche nulle)")
                footer1 = footer(0)
                footer2 = footer(1)
                footer3 = footer(2)
            Else
                footer1 = Nothing
                footer2 = Nothing
                footer3 = Nothing
            End If

            AnteprimaDiStampa(control, uscLay, header1, header2, header3, footer1, footer2, footer3)
        End Sub
        ''' <summary>
        ''' Stampa in PDF una griglia
        ''' </summary>
        ''' <param name="control">Controllo/visuale da stampare</param>
        ''' <param name="uscLay">Layout utilizzato per riportare il nome in intestazione</param>
        ''' <param name="header1">Prima colonna di intestazione (Null per riportare la questione di layout)</param>
        ''' <param name="header2">Seconda colonna di intestazione (Null per String.empty)</param>
        ''' <param name="header3">Terza colonna di intestazione (Null per data/ora)</param>
        ''' <param name="footer1">Prima colonna di pie di pagina (Null per String.empty)</param>
        ''' <param name="footer2">Seconda colonna di intestazione (Null per String.empty)</param>
        ''' <param name="footer3">Terza colonna di intestazione (Null per pagina x di y)</param>
        Private Shared Sub AnteprimaDiStampa(ByVal control As IPrintable, ByVal uscLay As uscLayout, ByVal header1 As String, ByVal header2 As String, ByVal header3 As String, ByVal footer1 As String, ByVal footer2 As String, ByVal footer3 As String)
            Dim HeaderStr1 As String = header1
            Dim HeaderStr2 As String = header2
            Dim HeaderStr3 As String = header3
            Dim FooterStr1 As String = footer1
            Dim FooterStr2 As String = footer2
            Dim FooterStr3 As String = footer3


            ' An explicit header1 always wins, including an empty string, which suppresses the
            ' default. The layout name is used only when header1 is Nothing and a layout is given;
            ' otherwise the slot stays Nothing.
            If HeaderStr1 Is Nothing AndAlso Not uscLay Is Nothing Then HeaderStr1 = uscLay.GetSelectedLayoutName
            If HeaderStr2 Is Nothing Then HeaderStr2 = String.Empty
            ' The timestamp is taken when the preview is built, not when it is printed.
            If HeaderStr3 Is Nothing Then HeaderStr3 = Date.Now.ToString("dd/MM/yyyy HH:mm")

            If FooterStr1 Is Nothing Then FooterStr1 = String.Empty
            If FooterStr2 Is Nothing Then FooterStr2 = String.Empty
            ' The right footer defaults to the preview's localized page-number-of-total tag.
            If FooterStr3 Is Nothing Then FooterStr3 = PreviewLocalizer.Active.GetLocalizedString(PreviewStringId.PageInfo_PageNumberOfTotal)

            ' Each call builds its own PrintingSystem, so previews never share a document.
            Dim pic As PrintableComponentLink = New PrintableComponentLink(New PrintingSystem)

            pic.Component = control
            pic.Landscape = True
            pic.Margins.Top = 64
            pic.Margins.Bottom = 64
            pic.Margins.Left = 64
            pic.Margins.Right = 64
            pic.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
            pic.PageHeaderFooter.Header.Content.AddRange(New String() {HeaderStr1, HeaderStr2, HeaderStr3})
            pic.PageHeaderFooter.Footer.Content.AddRange(New String() {FooterStr1, FooterStr2, FooterStr3})
            pic.PageHeaderFooter.Footer.LineAlignment = DevExpress.XtraPrinting.BrickAlignment.Center

            pic.CreateDocument()
            ' The fit-to-width setting is applied after CreateDocument, once the document exists,
            ' and scales the content to one page wide.
            pic.PrintingSystem.Document.AutoFitToPagesWidth = 1
            pic.PrintingSystemBase.Document.AutoFitToPagesWidth = 1

            Dim pp As DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx = New DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx

            pp.PrintingSystem = pic.PrintingSystem
            ' The preview is modal and blocks the caller until it is closed.
            pp.ShowDialog()
            pp.Dispose()
            pic.PrintingSystem.Dispose()
            pic.Dispose()

        End Sub
    End Class
End Namespace
