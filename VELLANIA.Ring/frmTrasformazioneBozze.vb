' Loads draft invoices and credit notes into a grid, filtered by a date range, a document type
' chosen among four, a series and an open-only flag, and turns the ticked drafts into final
' documents. The constructor builds the form from an XML resource, binds its items to user data
' sources, registers event filters and handlers, and fills the type combo;
' SBO_Application_ItemEvent then dispatches button presses, checkbox toggles, sorts and combo
' changes. Loading runs SetData, the DraftsDM query, CaricaGriglia and CalcolaMostraTotali in that
' order. Transforming runs ControllaDati, CreateSaveList and Salva, then reloads the grid and
' opens the new documents in another form. Every count, check and save list reads the grid's "Sel"
' column.
Imports VELLANIA.Common.AddOn
Imports SAPbouiCOM
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Common.UI.UiUtils
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.Servizi

Partial Public Class frmTrasformazioneBozze

    ''' <summary>
    ''' Item UIDs, which must match the item IDs in the TrasformazioneBozze XML resource, because
    ''' SetControls and the binding calls look items up by these strings.
    ''' </summary>
    Private Const UID_txtDataDa As String = "txtDataDa"
    Private Const UID_txtDataA As String = "txtDataA"
    Private Const UID_grdBozze As String = "grdBozze"
    Private Const UID_cboTipoDoc As String = "cboTipoDoc"
    Private Const UID_chkSoloAperti As String = "chkSoloApe"
    Private Const UID_cboSerie As String = "cboSerie"
    Private Const UID_txtNumeroBozze As String = "txtNumBozz"
    Private Const UID_txtNumBozzeSelezionate As String = "txtNumBSel"
    Private Const UID_cmdCaricaBozze As String = "cmdCaricaB"
    Private Const UID_cmdTrasformaBozze As String = "cmdTrasfor"
    Private Const UID_cmdSelezionaTutto As String = "cmdSelTutt"
    Private Const UID_cmdDeselezionaTutto As String = "cmdDeselTu"
    Private Const UID_cmdVerificaBozze As String = "cmdVerific"

    ''' <summary>
    ''' Column UIDs of the grid's data table. CaricaGriglia writes cells by these names with
    ''' data-only XML, so each one must already exist as a column of that table; ControllaDati,
    ''' CreateSaveList and the verify button read cells back by the same names.
    ''' </summary>
    Private Const UID_ColRowsHeader As String = "RowsHeader"
    Private Const UID_ColSel As String = "Sel"
    Private Const UID_ColObjType As String = "ObjType"
    Private Const UID_ColDesTipoDoc As String = "DesTipoDoc"
    Private Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColNumRif As String = "NumRif"
    Private Const UID_ColNomeSerie As String = "NomeSerie"
    Private Const UID_ColNumDoc As String = "DocNum"
    Private Const UID_ColDataDoc As String = "DataDoc"
    Private Const UID_ColDataReg As String = "DataReg"
    Private Const UID_ColStato As String = "Stato"
    Private Const UID_ColCONAI As String = "CONAI"
    Private Const UID_ColCardCode As String = "CardCode"
    Private Const UID_ColCardName As String = "CardName"
    Private Const UID_ColDivisa As String = "Divisa"
    Private Const UID_ColTotDoc As String = "TotDoc"

    Private txtDataDa As EditText
    Private txtDataA As EditText
    Private cboTipoDoc As SAPbouiCOM.ComboBox
    Private chkSoloAperti As SAPbouiCOM.CheckBox
    Private cboSerie As SAPbouiCOM.ComboBox
    Private grdBozze As Grid
    Private txtNumeroBozze As EditText
    Private txtNumBozzeSelezionate As EditText

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    ''' <summary>
    ''' Result of the last query run by SetData.
    ''' </summary>
    Private ListaBozze As IList(Of DtoBozza)
    ''' <summary>
    ''' Drafts committed during the last Salva run; it is reset at the start of each run and shown
    ''' in the summary message even if the run fails.
    ''' </summary>
    Private NumBozzeTrasformate As Integer
    ''' <summary>
    ''' Final documents created by the last Salva run, cleared at its start and then handed to
    ''' MostraDocumentiDefinitivi.
    ''' </summary>
    Private ListaDocDefinitivi As New List(Of Documento)

    ''' <summary>
    ''' Runs only during Salva and re-shows MsgInCorso every 30 seconds while drafts are being
    ''' processed; WithEvents lets oTimer_Elapsed handle its ticks.
    ''' </summary>
    Private WithEvents oTimerRWM As Timers.Timer
    ''' <summary>
    ''' Last progress text, kept in a field so the timer handler can show it again.
    ''' </summary>
    Private MsgInCorso As String = ""


    ''' <summary>
    ''' Used both as the SAP form type and as the key for adding and removing event filters.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_TRASFORMAZIONE_BOZZE

    Sub New()
        Try
            CreateForm()
            ' Freezing avoids redraws while controls, bindings and combos are set up; Finally
            ' releases it even when an exception occurs.
            Form.Freeze(True)
            Try
                FormUniqueID = Form.UniqueID
                SetForm()
                CaricaCombo()
            Finally
                Form.Freeze(False)
            End Try

        Catch ex As Exception
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

            ' A COMException with ErrorCode -10 ends the constructor without a message box; every
            ' other failure is logged and also shown to the user.
            If TypeOf ex Is Runtime.InteropServices.COMException Then
                Dim oEx = DirectCast(ex, Runtime.InteropServices.COMException)
                If oEx.ErrorCode = -10 Then
                    Exit Sub
                End If
            End If

            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
        End Try
    End Sub

    Private Sub CreateForm()
        Dim oFormCreationParams As FormCreationParams

        oFormCreationParams = sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
        oFormCreationParams.FormType = FORM_TYPE
        ' The resource XML is passed through EnableAdaptFontSizeInFormXmlData before the form is
        ' created.
        oFormCreationParams.XmlData = EnableAdaptFontSizeInFormXmlData(My.Resources.TrasformazioneBozze)
        oFormCreationParams.UniqueID = GenerateFormUID()

        Form = sboApp.Forms.AddEx(oFormCreationParams)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
            ' Puts focus on the start-date field so the user can type the filter right away.
            Form.ActiveItem = UID_txtDataDa
        End If
    End Sub

    Private Sub SetForm()
        ' SetControls must run first, because SetColumns and SetSortableColumns further down use
        ' the grdBozze reference it fills.
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
        Form.Settings.Enabled = False

        ' Hides the grid's row headers.
        grdBozze.RowHeaders.Width = 0

        ' The open-only checkbox starts ticked by writing "Y" into its bound data source.
        SetUdsValue(Form, UID_chkSoloAperti, "Y")

        SetColumns()
        SetSortableColumns()
    End Sub

    Private Sub SetControls()
        txtDataDa = Form.Items.Item(UID_txtDataDa).Specific
        txtDataA = Form.Items.Item(UID_txtDataA).Specific
        cboTipoDoc = Form.Items.Item(UID_cboTipoDoc).Specific
        chkSoloAperti = Form.Items.Item(UID_chkSoloAperti).Specific
        cboSerie = Form.Items.Item(UID_cboSerie).Specific
        txtNumeroBozze = Form.Items.Item(UID_txtNumeroBozze).Specific
        txtNumBozzeSelezionate = Form.Items.Item(UID_txtNumBozzeSelezionate).Specific
        grdBozze = Form.Items.Item(UID_grdBozze).Specific
    End Sub

    Private Sub SetUDSAndBind()
        ' Binding each item to a user data source lets other methods read and write values by item
        ' UID through GetUdsValue and SetUdsValue; lengths are 15 for the type code, 1 for the Y/N
        ' checkbox and 10 for the series code.
        AddUDSAndBind(Form, UID_txtDataDa, "UDS_1", BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_txtDataA, "UDS_2", BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_cboTipoDoc, "UDS_3", BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_chkSoloAperti, "UDS_4", BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_txtNumeroBozze, "UDS_5", BoDataType.dt_SHORT_NUMBER)
        AddUDSAndBind(Form, UID_txtNumBozzeSelezionate, "UDS_6", BoDataType.dt_SHORT_NUMBER)
        AddUDSAndBind(Form, UID_cboSerie, "UDS_7", BoDataType.dt_SHORT_TEXT, 10)
    End Sub

    Private Sub SetEventFilters()
        ' Subscribes every event type for this form type; the FORM_UNLOAD branch removes the
        ' filter again.
        AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetData()
        Form.Freeze(True)
        Try
            ' Each filter left as Nothing is passed unset to DraftsDM.GetBozzeTrasformazione; an
            ' empty date data source leaves its date Nothing.
            Dim dataDa As Date? = Nothing
            Dim dataA As Date? = Nothing
            Dim tipoDoc As String = ""
            Dim soloApertI As Boolean
            Dim serie As Integer? = Nothing

            'prendo dalle uds perchè cambio spesso i valori direttamente dalle uds dai vari metodi, e in tal per evito di risettarli
            If GetUdsValue(Form, UID_txtDataDa) <> "" Then dataDa = StringToDate(txtDataDa.String)
            If GetUdsValue(Form, UID_txtDataA) <> "" Then dataA = StringToDate(txtDataA.String)
            If cboTipoDoc.Selected IsNot Nothing Then tipoDoc = cboTipoDoc.Selected.Value
            If chkSoloAperti.Checked Then soloApertI = True

            ' The blank entry that CaricaComboSerie adds leaves serie Nothing; a series value such
            ' as "12" becomes 12.
            If Not String.IsNullOrWhiteSpace(cboSerie.Value) Then
                serie = CInt(cboSerie.Value)
            End If

            ListaBozze = DraftsDM.GetBozzeTrasformazione(dataDa, dataA, tipoDoc, soloApertI, serie)

            CaricaGriglia(ListaBozze)
            CalcolaMostraTotali()

        Catch ex As Exception
            ' Logged here and rethrown, so Manage_cmdCaricaBozze_Click can show the message;
            ' Finally still unfreezes the form.
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    Private Sub CaricaCombo()
        CaricaComboTipiDocumento()
    End Sub

    ''' <summary>
    ''' The same four object types feed both the type combo and the merged series list used when no
    ''' type is selected.
    ''' </summary>
    Private Function GetTipiOggetto() As IEnumerable(Of SAPbobsCOM.BoObjectTypes)
        Dim list As New List(Of SAPbobsCOM.BoObjectTypes)
        With list
            .Add(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
            .Add(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)

            .Add(SAPbobsCOM.BoObjectTypes.oInvoices)
            .Add(SAPbobsCOM.BoObjectTypes.oCreditNotes)
        End With

        Return list
    End Function

    Private Sub CaricaComboTipiDocumento()
        ' Carico la combo dei tipi documento
        With cboTipoDoc.ValidValues
            For Each ot As SAPbobsCOM.BoObjectTypes In GetTipiOggetto()
                ' Each value is the numeric object code as a string, and the description comes
                ' from ServiziDocumento; CaricaComboSerie passes this value to LoadSeries.
                .Add(CInt(ot).ToString, Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(ot))
            Next
        End With

        ' Purchase invoices are the preselected type.
        cboTipoDoc.Select(CInt(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices).ToString, BoSearchKey.psk_ByValue)
    End Sub

    Private Sub CaricaComboSerie()
        ' With a type selected, the combo holds that type's series plus a trailing blank entry, so
        ' the user can clear the series filter.
        If cboTipoDoc.Selected IsNot Nothing Then
            cboSerie.ValidValues.LoadSeries(cboTipoDoc.Selected.Value, BoSeriesMode.sf_View)
            cboSerie.ValidValues.Add("", "")
        Else
            ' With no type selected, the series of all four types are merged. The dictionary is
            ' keyed by series value, so a series seen under several types is listed once with the
            ' first description found.
            Dim series As New Dictionary(Of String, String)
            With cboSerie.ValidValues
                For Each tipo As SAPbobsCOM.BoObjectTypes In GetTipiOggetto()
                    .LoadSeries(CStr(tipo), BoSeriesMode.sf_View)

                    ' Reads back whatever the combo holds after each LoadSeries; ContainsKey skips
                    ' values already collected.
                    For Each v As SAPbouiCOM.ValidValue In cboSerie.ValidValues
                        If Not series.ContainsKey(v.Value) Then
                            series.Add(v.Value, v.Description)
                        End If
                    Next
                Next

                ' The combo is rebuilt from the dictionary with the blank entry first.
                ClearCombo(cboSerie)
                .Add("", "")
                For Each item In series
                    .Add(item.Key, item.Value)
                Next
            End With
        End If
    End Sub

    Private Sub CalcolaMostraTotali()
        ' The total is the row count of the data table, and the selected count is the number of
        ' rows whose Sel is "Y": 10 rows with 3 ticked show "10" and "3".
        txtNumeroBozze.Value = grdBozze.DataTable.Rows.Count.ToString
        txtNumBozzeSelezionate.Value = CreateSaveList.Count.ToString
    End Sub

    Private Sub CaricaGriglia(docs As IList(Of DtoBozza))
        ' The serialized table takes the grid data table's UID, so LoadSerializedXML fills that
        ' same table.
        Dim dt As New B1DataTableStructure.DataTable
        dt.Uid = grdBozze.DataTable.UniqueID

        For Each item In docs
            Dim r As New B1DataTableStructure.Row
            ' Every row starts unticked.
            r.AddCell(UID_ColSel, "N")
            r.AddCell(UID_ColObjType, item.DocObjectCode)
            r.AddCell(UID_ColDesTipoDoc, Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(item.DocObjectCode))
            r.AddCell(UID_ColDocEntry, item.DocEntry)
            r.AddCell(UID_ColNumRif, item.NumeroRiferimento)
            r.AddCell(UID_ColNomeSerie, item.NomeSerie)
            r.AddCell(UID_ColNumDoc, item.NumDoc)
            ' A date equal to Nothing is left out of the row, so the cell stays at the null date
            ' that ControllaDati rejects.
            If item.DataReg <> Nothing Then r.AddCell(UID_ColDataReg, item.DataReg)
            If item.DataDoc <> Nothing Then r.AddCell(UID_ColDataDoc, item.DataDoc)
            r.AddCell(UID_ColStato, item.Stato)
            ' The CONAI boolean is stored as "Y"/"N"; CreateSaveList turns it back into a boolean.
            r.AddCell(UID_ColCONAI, (If(item.CONAI, "Y", "N")).ToString)
            r.AddCell(UID_ColCardCode, item.CardCode)
            r.AddCell(UID_ColCardName, item.CardName)
            r.AddCell(UID_ColDivisa, item.Divisa)
            r.AddCell(UID_ColTotDoc, item.TotDoc)
            dt.Rows.Add(r)
        Next
        grdBozze.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, dt.Serialize())
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only after-action events of this form instance are handled. For a checkbox click this
        ' means the cell already holds its new value, so "Y" means the row has just been ticked.
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case BoEventTypes.et_GOT_FOCUS, BoEventTypes.et_LOST_FOCUS
                Case BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdCaricaBozze
                            Manage_cmdCaricaBozze_Click()
                        Case UID_cmdVerificaBozze
                            Manage_cmdVerificaBozze_Click()
                        Case UID_cmdTrasformaBozze
                            Manage_cmdTrasformaBozze_Click()
                        Case UID_grdBozze
                            ' Row > -1 skips clicks that do not land on a data row.
                            If pVal.ColUID = UID_ColSel AndAlso pVal.Row > -1 Then
                                SelColChecked(GetGridCellValue(grdBozze, UID_ColSel, pVal.Row).ToString = "Y", pVal.Row)
                            End If
                        Case UID_cmdSelezionaTutto
                            SelezionaTutto(True)
                        Case UID_cmdDeselezionaTutto
                            SelezionaTutto(False)
                    End Select

                Case BoEventTypes.et_KEY_DOWN
                    ' CharPressed 32 is the space key, which toggles the checkbox from the
                    ' keyboard and needs the same selection and total update as a click.
                    If pVal.ItemUID = UID_grdBozze AndAlso pVal.ColUID = UID_ColSel AndAlso pVal.CharPressed = 32 AndAlso pVal.Row > -1 Then
                        SelColChecked(GetGridCellValue(grdBozze, UID_ColSel, pVal.Row).ToString = "Y", pVal.Row)
                    End If

                Case BoEventTypes.et_FORM_RESIZE
                    ' The Sel and DocEntry widths are applied again after every resize.
                    SetColumns()

                Case BoEventTypes.et_GRID_SORT
                    RimuoviSelezioneColonna(pVal.ColUID)

                Case BoEventTypes.et_COMBO_SELECT
                    If pVal.ItemUID = UID_cboTipoDoc Then
                        ' Changing the type reloads the series list and clears the chosen series,
                        ' because a series of the old type may not belong to the new one.
                        CaricaComboSerie()
                        SetUdsValue(Form, UID_cboSerie, "")
                    End If

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    ' Removing the filters and handlers on unload stops a closed form from
                    ' receiving events.
                    RemoveFilters()
                    RemoveHandlers()
            End Select
        End If
    End Sub

    Private Sub SetColumns()
        grdBozze.Columns.Item(UID_ColSel).Width = 27
        grdBozze.Columns.Item(UID_ColDocEntry).Width = 17
        ' DocEntry keeps only a narrow, untitled column.
        grdBozze.Columns.Item(UID_ColDocEntry).TitleObject.Caption = ""
    End Sub

    Private Sub SetSortableColumns()
        For Each oCol As SAPbouiCOM.GridColumn In grdBozze.Columns
            ' Sel is left unsortable while every other column can be sorted.
            If oCol.UniqueID <> UID_ColSel Then
                oCol.TitleObject.Sortable = True
            End If
        Next
    End Sub

    Private Sub RimuoviSelezioneColonna(column As String)
        ' Called after each grid sort with the sorted column's UID, sending a click to that
        ' column's title.
        grdBozze.Columns.Item(column).TitleObject.Click(BoCellClickType.ct_Regular, 4096)
    End Sub

    Private Sub SelezionaTutto(sel As Boolean)
        ' An empty grid needs no work and shows no status message.
        If grdBozze.Rows.Count = 0 Then Exit Sub

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        Try
            Form.Freeze(True)

            For r As Integer = 0 To grdBozze.DataTable.Rows.Count - 1
                ' Ticking sets every Sel cell to "Y" and unticking sets it to "N". When unticking,
                ' each row is also removed from the row selection through SelColChecked, which
                ' recalculates the totals once per row.
                grdBozze.DataTable.SetValue(UID_ColSel, r, (IIf(sel, "Y", "N")).ToString)
                If Not sel Then SelColChecked(sel, r)
            Next

            If sel Then
                ' When ticking, all rows are added to the row selection in one range (5 rows give
                ' AddRange(0, 5)), followed by a single totals update.
                grdBozze.Rows.SelectedRows.AddRange(0, grdBozze.Rows.Count)
                CalcolaMostraTotali()
            End If

            'serve per aggiornare (renderizzare) la griglia
            grdBozze.Columns.Item(UID_ColCardCode).Click()

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)

        Catch ex As Exception
            ' On failure the status bar is cleared and the exception rethrown; Finally unfreezes
            ' the form.
            StatusBarMsg("", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_None)
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the grid's highlighted row selection in step with a row's checkbox. The totals
    ''' themselves come from the Sel column, not from SelectedRows.
    ''' </summary>
    Private Sub SelColChecked(checked As Boolean, row As Integer)
        Dim dt = grdBozze.DataTable

        If checked Then
            grdBozze.Rows.SelectedRows.Add(row)
        Else
            grdBozze.Rows.SelectedRows.Remove(row)
        End If

        CalcolaMostraTotali()
    End Sub

    Private Sub Manage_cmdCaricaBozze_Click()
        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        Try
            ' Also called after a transformation to refresh the grid; exceptions rethrown by
            ' SetData end up in the message box below.
            SetData()
            If grdBozze.Rows.Count = 0 Then
                StatusBarMsg("Nessun bozza trovata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Else
                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub Manage_cmdTrasformaBozze_Click()
        ' Button 1 is "Si"; any other answer cancels before anything changes.
        If sboApp.MessageBox("Si conferma l'operazione?", 2, "Si", "No") <> 1 Then Exit Sub
        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        ' On failure ControllaDati writes its own status message over "Operazione in corso...".
        If ControllaDati() = False Then Exit Sub

        Try
            ' The save list is built once, from the rows ticked at this moment.
            Salva(CreateSaveList)
            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try

        ' This runs even when Salva fails. For example, if the third of 5 ticked drafts fails,
        ' drafts 1 and 2 remain converted and the message reads "Trasformate 2 bozze su 5". The
        ' selected count is read before the reload below resets the grid.
        sboApp.MessageBox("Trasformate " & NumBozzeTrasformate & " bozze su " & txtNumBozzeSelezionate.String & " selezionate." & vbCrLf &
                          "L'elenco delle bozze verrà ora aggiornato.")
        Manage_cmdCaricaBozze_Click()
        ' Shows only the documents Salva recorded, so after a failure it lists those converted
        ' before it.
        MostraDocumentiDefinitivi(ListaDocDefinitivi)
    End Sub

    Private Function ControllaDati() As Boolean
        Dim dt As SAPbouiCOM.DataTable = grdBozze.DataTable
        Dim irow As Integer
        Dim sel As Boolean

        ' Stops at the first ticked row that has no registration date, then at the first with no
        ' document date. Clicking that cell moves the user to the row that needs fixing.
        For irow = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, irow).ToString = "Y" Then
                sel = True

                ' A row whose date was left unset in CaricaGriglia reads back as the ERP's null date
                ' (30/12/1899), which AddOn.DateIsNull tells apart.
                If DateIsNull(CDate(dt.GetValue(UID_ColDataReg, irow))) Then
                    StatusBarMsg("Data di registrazione mancante, richiamare la bozza e inserirla.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    With grdBozze.Columns.Item(UID_ColDataReg)
                        .Click(irow)
                    End With
                    Return False
                End If

                If DateIsNull(CDate(dt.GetValue(UID_ColDataDoc, irow))) Then
                    StatusBarMsg("Data documento mancante, richiamare la bozza e inserirla.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    With grdBozze.Columns.Item(UID_ColDataDoc)
                        .Click(irow)
                    End With
                    Return False
                End If
            End If
        Next

        ' Reached only when every ticked row has both dates; with no row ticked the transformation
        ' is refused.
        If sel = False Then
            StatusBarMsg("Selezionare almeno un documento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True
    End Function

    Private Function CreateSaveList() As IList(Of DtoBozza)
        Dim list As New List(Of DtoBozza)
        Dim dt As SAPbouiCOM.DataTable = grdBozze.DataTable
        Dim row As DtoBozza

        For i = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                row = New DtoBozza
                ' ObjType is the drafts object code because Salva loads attachments under the
                ' draft's key, while DocObjectCode keeps the type the draft will become.
                row.ObjType = CInt(SAPbobsCOM.BoObjectTypes.oDrafts).ToString
                row.DocEntry = CInt(dt.GetValue(UID_ColDocEntry, i))
                row.CONAI = CBool(IIf(dt.GetValue(UID_ColCONAI, i).ToString = "Y", True, False))
                row.DocObjectCode = dt.GetValue(UID_ColObjType, i).ToString
                list.Add(row)
            End If
        Next

        Return list
    End Function

    Private Sub Salva(lista As IList(Of DtoBozza))
        ' Counters and the result list are reset so the summary and the document list reflect only
        ' this run.
        NumBozzeTrasformate = 0
        ListaDocDefinitivi.Clear()

        Dim Doc2Num As Integer
        ' One drafts business object is reused for every draft to find and delete it after
        ' conversion.
        Dim oDoc As SAPbobsCOM.Documents = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oDrafts)

        Me.oTimerRWM = New Timers.Timer
        Dim docs2 As Documento

        Using Me.oTimerRWM
            ' 30000 ms is 30 seconds between progress refreshes; Using disposes the timer once the
            ' loop ends.
            Me.oTimerRWM.Interval = 30000
            Me.oTimerRWM.Enabled = True

            For Each b In lista

                ' Each draft runs in its own transaction, so a failure rolls back only the current
                ' draft while earlier ones stay committed.
                mdlMain.Company.StartTransaction()

                Try
                    MsgInCorso = String.Format("Elaborazione bozza {0} di {1}...", lista.IndexOf(b) + 1, lista.Count)
                    MostraMsgInCorso()

                    ' Attachments are read under the draft's key before conversion, then moved to
                    ' the new document's key below.
                    Dim allegati = ArchiviazioneDM.CaricaAllegati(b.ObjType, b.DocEntry)

                    ' The returned value is the new document's key; MostraDocumentiDefinitivi
                    ' later passes it to GetByKey.
                    Doc2Num = Common.Servizi.ServiziDocumento.TrasformaBozzaInEffettivo(b.DocEntry)

                    ' A draft no longer found is not treated as an error; a failed Remove aborts
                    ' this draft and rolls back its conversion.
                    If oDoc.GetByKey(b.DocEntry) Then
                        If oDoc.Remove <> 0 Then
                            Throw New ApplicationException("Errore in eliminazione bozza: " & mdlMain.Company.GetLastErrorCode & " " & mdlMain.Company.GetLastErrorDescription)
                        End If
                    End If

                    If b.CONAI Then ServiziConai.AggiornaPrimaNotaDaDocumento(b.DocObjectCode, Doc2Num)

                    mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
                    NumBozzeTrasformate += 1

                    ' Rekeying runs after the commit: if it throws, the draft stays converted and
                    ' counted but is not added to ListaDocDefinitivi, and the rollback below is
                    ' skipped because no transaction is open.
                    ArchiviazioneDM.CambiaChiave(allegati, b.DocObjectCode, Doc2Num, RingParams.Archiviazione.CartellaArchiviazioneDocumenti)

                    Try
                        ServiziArchiviazione.ApplicaProtocolloSuAllegati(b.DocObjectCode, Doc2Num)
                    Catch ex As Exception
                        ' A protocol failure is only logged, so the loop continues with the next
                        ' draft.
                        ServiziLog.LogException(New ApplicationException("Problema durante l'applicazione del protocollo sugli allegati.", ex))
                    End Try

                    ' Lo aggiungiamo a quelli da mostrare all'utente.

                    docs2 = New Documento(b.DocObjectCode, Doc2Num)
                    ListaDocDefinitivi.Add(docs2)
                Catch ex As Exception
                    StopDisposeTimer()
                    ' Any failure stops the timer, rolls back the open transaction and rethrows,
                    ' so the remaining drafts are not processed.
                    If mdlMain.Company.InTransaction Then mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                    Throw
                End Try
            Next
        End Using
    End Sub

    Private Sub MostraMsgInCorso()
        StatusBarMsg(MsgInCorso, BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
    End Sub

    Private Sub StopDisposeTimer()
        If Me.oTimerRWM IsNot Nothing Then
            Me.oTimerRWM.Enabled = False
            Me.oTimerRWM.Dispose()
        End If
    End Sub


    Private Sub oTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles oTimerRWM.Elapsed
        Try
            ' System.Timers.Timer raises Elapsed on a thread-pool thread. Every exception is
            ' swallowed so a failing UI call never escapes the handler.
            sboApp.RemoveWindowsMessage(BoWindowsMessageType.bo_WM_TIMER, True)
            Me.MostraMsgInCorso()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MostraDocumentiDefinitivi(docs As List(Of Documento))
        ' With nothing converted, no status message and no list form appear.
        If docs Is Nothing OrElse docs.Count = 0 Then Exit Sub
        Dim oDoc As SAPbobsCOM.Documents

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        Try
            For Each item In docs
                ' ObjectType is the numeric object code string taken from DocObjectCode, converted
                ' to the enum to open the matching business object.
                oDoc = mdlMain.Company.GetBusinessObject(CType(item.ObjectType, SAPbobsCOM.BoObjectTypes))
                If oDoc.GetByKey(item.DocEntry) Then
                    item.DocDate = oDoc.DocDate
                    item.DocNum = oDoc.DocNum
                    item.CardCode = oDoc.CardCode
                    item.CardName = oDoc.CardName
                End If
                ' The COM object is released on every pass, including when GetByKey finds nothing
                ' and the entry keeps its unfilled fields.
                ComUtils.Release(oDoc)
            Next

            Dim f As New frmElencoDocumenti("Elenco documenti definitivi", docs)
            f.Show()

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub Manage_cmdVerificaBozze_Click()
        Dim docIDs As New List(Of Integer)
        Dim dt As SAPbouiCOM.DataTable = grdBozze.DataTable

        ' Collects the keys of ticked rows; with none ticked no verification form opens and no
        ' message is shown.
        For i = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                docIDs.Add(CInt(dt.GetValue(UID_ColDocEntry, i)))
            End If
        Next

        If docIDs.Count > 0 Then
            Dim f As New frmTrasformazioneBozzeVerifica(docIDs)
            f.Show()
        End If
    End Sub

    Public Sub Close()
        ' Closing raises FORM_UNLOAD, whose branch in the item handler removes the filters and
        ' handlers.
        Form.Close()
    End Sub

End Class
