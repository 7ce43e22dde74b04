' Builds and drives a leasing-contract schedule window in the SAP Business One client, filtered by
' business partner, contract number and whether concluded contracts are included. The constructor
' creates the form from an XML resource, then SetForm wires up the controls, user data sources,
' event filters, handlers and pickers. SBO_Application_ItemEvent routes user actions. The OK
' button loads data through ServiziContrattoLeasing into the grid, in either per-year amortization
' mode or deferral-at-date mode. Only a deferral-mode load stores its rows in
' ProspettoRiscontoAllaData. That list is what the journal-generation dialog and DoGeneraPrimeNota
' later post from, so a deferral-mode load must come before entry generation.
Imports System.Drawing
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.UI
Imports VELLANIA.Common.Servizi
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn

Partial Public Class frmProspettoLeasing
    ''' <summary>
    ''' The same value is passed as the form type when the form is created and as the key for adding
    ''' and removing event filters, so both must stay aligned.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_PROSPETTO_LEASING

    ''' <summary>
    ''' These item UIDs must match the item IDs in the ProspettoLeasing XML resource, because
    ''' SetControls and the event handler look controls up by these strings.
    ''' </summary>
    Private Const UID_txtCodiceBP As String = "5"
    Private Const UID_txtRagioneSociale As String = "8"
    Private Const UID_txtNumeroContratto As String = "7"
    Private Const UID_grdProspetto As String = "grdProsp"
    Private Const UID_optPianoAmmortamento As String = "11"
    Private Const UID_optRiscontoAllaData As String = "13"
    Private Const UID_txtDataRisconto As String = "14"
    Private Const UID_chkIncludiConclusi As String = "16"

    ''' <summary>
    ''' Choose-from-list UIDs defined in the form XML, attached to the text boxes in SetPickers and
    ''' matched again in the CHOOSE_FROM_LIST branch.
    ''' </summary>
    Private Const UID_CflBP As String = "CFL_BP"
    Private Const UID_CflContratto As String = "CFL_CONLEA"

    Private Const UID_cmdOk As String = "cmdOk"
    Private Const UID_cmdGeneraPN As String = "15"

    ''' <summary>
    ''' Column UIDs of the grid's DataTable. CaricaGriglia writes values by these names and
    ''' FormattaGriglia finds column positions by them, so renaming one requires the same change in
    ''' the XML resource.
    ''' </summary>
    Private Const UID_ColCodiceBP As String = "CodiceBP"
    Private Const UID_ColRagSoc As String = "RagSoc"
    Private Const UID_ColNumContrat As String = "NumContrat"
    Private Const UID_ColNumRateP As String = "NumRateP"
    Private Const UID_ColNumTotRate As String = "NumTotRate"
    Private Const UID_ColImpCanAnt As String = "ImpCanAnt"
    Private Const UID_ColImpCanPer As String = "ImpCanPer"
    Private Const UID_ColCanPerDed As String = "CanPerDed"
    Private Const UID_ColAnno As String = "Anno"
    Private Const UID_ColGiorniAnno As String = "Giorni"
    Private Const UID_ColDeducAnno As String = "DeducAnno"
    Private Const UID_ColNumeroDocumenti As String = "NDocumenti"
    Private Const UID_ColImpCanAnno As String = "ImpCanAnno"
    Private Const UID_ColMaxiCan As String = "MaxiCan"
    Private Const UID_ColTotAnno As String = "TotAnno"
    Private Const UID_ColRisconto As String = "Risconto"
    Private Const UID_ColInteresseForfettario As String = "InterForf"

    Private txtCodiceBP As EditText
    Private txtRagioneSociale As EditText
    Private txtNumeroContratto As EditText
    Private grdProspetto As Grid
    Private optPianoAmmortamento As OptionBtn
    Private optRiscontoAllaData As OptionBtn
    Private txtDataRisconto As EditText

    ''' <summary>
    ''' Annual-instalments column. Its linked object type gives it a link arrow, and pressing that
    ''' arrow is intercepted in the item event to open a document list instead.
    ''' </summary>
    Private ColTotCanoniAnnuo As EditTextColumn

    Private chkIncludiConclusi As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Result of the last deferral-at-date load. It is reset to Nothing at the start of every load
    ''' and stays Nothing after an amortization-mode load. It is the data source for provisional
    ''' journal entry generation.
    ''' </summary>
    Private ProspettoRiscontoAllaData As IList(Of DtoProspettoLeasing)

    ''' <summary>
    ''' The form is frozen while it is configured so the client does not redraw each step. A COM
    ''' error with code -10 is still logged but skips the message box, while any other failure is
    ''' both logged and shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            CreateForm()

            Form.Freeze(True)

            FormUniqueID = Form.UniqueID
            SetForm()

            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            If Not (TypeOf ex Is Runtime.InteropServices.COMException AndAlso DirectCast(ex, Runtime.InteropServices.COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Font-size adaptation is applied to the XML before it is passed to AddEx, and a freshly
    ''' generated unique ID lets several instances of this form type coexist.
    ''' </summary>
    Private Sub CreateForm()
        Dim fcp As FormCreationParams = sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = FORM_TYPE
        fcp.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ProspettoLeasing)
        fcp.UniqueID = GenerateFormUID()

        Me.Form = sboApp.Forms.AddEx(fcp)
    End Sub

    ''' <summary>
    ''' The guard covers a constructor that failed before Form was assigned, in which case Show does
    ''' nothing.
    ''' </summary>
    Public Sub Show()
        If Me.Form IsNot Nothing Then
            UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The order matters: SetControls must fill the control fields before binding, handlers,
    ''' pickers and the default option use them.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        Form.Settings.Enabled = False
        grdProspetto.RowHeaders.Width = 0
        ' Amortization mode is the default, so ControllaDate does not require a date until the
        ' user switches modes.
        optPianoAmmortamento.Selected = True

        SetColumns()
    End Sub

    Private Sub SetPickers()
        txtCodiceBP.ChooseFromListUID = UID_CflBP
        txtCodiceBP.ChooseFromListAlias = "CardCode"

        txtNumeroContratto.ChooseFromListUID = UID_CflContratto
        txtNumeroContratto.ChooseFromListAlias = "U_NumContratto"
    End Sub

    Private Sub SetControls()
        txtCodiceBP = DirectCast(Form.Items.Item(UID_txtCodiceBP).Specific, EditText)
        txtRagioneSociale = DirectCast(Form.Items.Item(UID_txtRagioneSociale).Specific, EditText)
        txtNumeroContratto = DirectCast(Form.Items.Item(UID_txtNumeroContratto).Specific, EditText)
        grdProspetto = DirectCast(Form.Items.Item(UID_grdProspetto).Specific, Grid)
        optPianoAmmortamento = DirectCast(Form.Items.Item(UID_optPianoAmmortamento).Specific, OptionBtn)
        optRiscontoAllaData = DirectCast(Form.Items.Item(UID_optRiscontoAllaData).Specific, OptionBtn)
        txtDataRisconto = DirectCast(Form.Items.Item(UID_txtDataRisconto).Specific, EditText)
        chkIncludiConclusi = DirectCast(Form.Items.Item(UID_chkIncludiConclusi).Specific, SAPbouiCOM.CheckBox)

        ' Grouping makes the two option buttons mutually exclusive, so exactly one mode is active
        ' when SetData tests optPianoAmmortamento.Selected.
        optRiscontoAllaData.GroupWith(UID_optPianoAmmortamento)

        ' The column object is fetched from the grid's Columns collection, so the grid's DataTable
        ' must already define the annual-instalments column when this runs.
        ColTotCanoniAnnuo = grdProspetto.Columns.Item(UID_ColImpCanAnno)
        ColTotCanoniAnnuo.LinkedObjectType = "18"
    End Sub

    ''' <summary>
    ''' The lengths cap what each field can hold, for example 15 characters for the partner code.
    ''' Both option buttons share UDS_4, which is how the grouped pair stores a single selection
    ''' value.
    ''' </summary>
    Private Sub SetUDSAndBind()
        AddUDSAndBind(Form, UID_txtCodiceBP, "UDS_1", BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_txtRagioneSociale, "UDS_2", BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Form, UID_txtNumeroContratto, "UDS_3", BoDataType.dt_SHORT_TEXT, 30)
        AddUDSAndBind(Form, UID_optPianoAmmortamento, "UDS_4", BoDataType.dt_SHORT_TEXT, 1)
        ' The second option is bound to the existing UDS_4 without creating a new source. A second
        ' AddUDSAndBind call here would try to add a duplicate data source.
        DirectCast(optRiscontoAllaData.DataBind, IDataBind).SetBound(True, "", "UDS_4")
        AddUDSAndBind(Form, UID_txtDataRisconto, "UDS_5", BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_chkIncludiConclusi, "UDS_6", BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    ''' <summary>
    ''' All event types are requested for this form type. The matching removal runs on FORM_UNLOAD.
    ''' </summary>
    Private Sub SetEventFilters()
        AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Picks the service call by mode, then fills the grid. Exceptions are logged and rethrown so
    ''' Manage_cmdCaricaProspetto_Click can report them. The Finally block unfreezes the form even
    ''' on failure.
    ''' </summary>
    Private Sub SetData()
        Form.Freeze(True)
        Try
            Dim DatiProspetto As IList(Of DtoProspettoLeasing)
            If optPianoAmmortamento.Selected Then
                DatiProspetto = ServiziContrattoLeasing.GetPianoAmmortamento(txtCodiceBP.String, txtNumeroContratto.String, chkIncludiConclusi.Checked)
            Else
                ' The date text is converted without its own check. ControllaDate has already
                ' rejected an empty date in this mode before SetData is reached.
                DatiProspetto = ServiziContrattoLeasing.GetProspettoRiscontoAllaData(txtCodiceBP.String, txtNumeroContratto.String, StringToDate(txtDataRisconto.String), chkIncludiConclusi.Checked)
                ' Only this branch keeps the result, because only the deferral-at-date figures
                ' feed journal generation.
                Me.ProspettoRiscontoAllaData = DatiProspetto
            End If

            CaricaGriglia(DatiProspetto)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the table, adds all rows in one call, then writes each item by index. Nullable
    ''' amounts become text, so a missing value shows as blank instead of zero. Decimal totals are
    ''' converted to Double for the numeric columns. With an empty list the grid simply ends up with
    ''' no rows.
    ''' </summary>
    Private Sub CaricaGriglia(prosp As IList(Of DtoProspettoLeasing))
        With grdProspetto.DataTable
            .Rows.Clear()
            .Rows.Add(prosp.Count)

            For i As Integer = 0 To prosp.Count - 1
                .SetValue(UID_ColCodiceBP, i, prosp(i).CodiceBP)
                .SetValue(UID_ColRagSoc, i, prosp(i).RagioneSociale)
                .SetValue(UID_ColNumContrat, i, prosp(i).NumeroContratto)
                .SetValue(UID_ColNumRateP, i, NullableToString(prosp(i).NumeroRatePeriodiche))
                .SetValue(UID_ColNumTotRate, i, NullableToString(prosp(i).NumeroTotaleRate))
                .SetValue(UID_ColImpCanAnt, i, NullableToString(prosp(i).ImportoCanoneAnticipato))
                .SetValue(UID_ColImpCanPer, i, NullableToString(prosp(i).ImportoCanonePeriodico))
                .SetValue(UID_ColCanPerDed, i, NullableToString(prosp(i).CanoneDeducibileGiornaliero))
                .SetValue(UID_ColAnno, i, prosp(i).Anno)
                .SetValue(UID_ColGiorniAnno, i, prosp(i).GiorniAnno)
                .SetValue(UID_ColDeducAnno, i, Convert.ToDouble(prosp(i).DeducibileAnno))
                .SetValue(UID_ColNumeroDocumenti, i, prosp(i).NumeroDocumenti)
                .SetValue(UID_ColImpCanAnno, i, Convert.ToDouble(prosp(i).ImportoCanoniAnno))
                .SetValue(UID_ColMaxiCan, i, Convert.ToDouble(prosp(i).MaxicanoneAnno))
                .SetValue(UID_ColTotAnno, i, Convert.ToDouble(prosp(i).TotaleAnno))
                .SetValue(UID_ColRisconto, i, Convert.ToDouble(prosp(i).RiscontoAnno))
                .SetValue(UID_ColInteresseForfettario, i, Convert.ToDouble(prosp(i).InteresseForfettario))
            Next
        End With

        ' Captions and visibility are set after filling, and FormattaGriglia runs last because it
        ' reads the values just written.
        SetGriglia()
        FormattaGriglia(prosp)
    End Sub

    ''' <summary>
    ''' The year column only makes sense per year in amortization mode, so it is hidden in date mode
    ''' and the captions drop the word for year.
    ''' </summary>
    Private Sub SetGriglia()
        If optPianoAmmortamento.Selected Then
            grdProspetto.Columns.Item(UID_ColAnno).Visible = True

            grdProspetto.Columns.Item(UID_ColDeducAnno).TitleObject.Caption = "Deducibile anno"
            grdProspetto.Columns.Item(UID_ColImpCanAnno).TitleObject.Caption = "Tot. canoni anno"
            grdProspetto.Columns.Item(UID_ColTotAnno).TitleObject.Caption = "Tot. anno"
        Else
            grdProspetto.Columns.Item(UID_ColAnno).Visible = False

            grdProspetto.Columns.Item(UID_ColDeducAnno).TitleObject.Caption = "Deducibile"
            grdProspetto.Columns.Item(UID_ColImpCanAnno).TitleObject.Caption = "Tot. canoni"
            grdProspetto.Columns.Item(UID_ColTotAnno).TitleObject.Caption = "Totale"
        End If
    End Sub

    ''' <summary>
    ''' Formats with two decimals in the current culture. For example, 1500 becomes "1,500.00" under
    ''' an en-US culture, and Nothing becomes "".
    ''' </summary>
    Private Function NullableToString(value As Nullable(Of Decimal)) As String
        NullableToString = If(value.HasValue, value.Value.ToString("n2"), "")
    End Function

    ''' <summary>
    ''' Integer counterpart with no formatting, so 36 becomes "36" and Nothing becomes "".
    ''' </summary>
    Private Function NullableToString(value As Nullable(Of Integer)) As String
        NullableToString = If(value.HasValue, CStr(value.Value), "")
    End Function


    ''' <summary>
    ''' The handler receives events for every open form. The UniqueID check limits processing to
    ''' this instance.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' Codice eseguito solo sulla form corrente. 
        ' Nel caso di form multiple se non si vuole abilitare l'handler anche per tutte le form derivate il controllo è necessario 
        If pVal.FormUID <> Me.FormUniqueID Then
            Exit Sub
        End If

        If pVal.BeforeAction Then
            ' Gestione degli eventi prima dell'elaborazione standard
            Select Case pVal.EventType
                Case BoEventTypes.et_MATRIX_LINK_PRESSED
                    ' Cancels the standard link navigation. The grid row index is then converted
                    ' to the matching DataTable row.
                    BubbleEvent = False
                    ' GetDataTableRowIndex maps the clicked visual row to its DataTable row, so
                    ' the lookup still hits the right data if the grid's row order differs from
                    ' the table's.
                    VisualizzaDocumentiContratto(grdProspetto.GetDataTableRowIndex(pVal.Row))
            End Select

        Else
            ' Gestione degli eventi dopo l'elaborazione standard
            Select Case pVal.EventType
                Case BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        ' Choosing date mode moves focus to the date field, since a date is
                        ' required before loading.
                        Case UID_optRiscontoAllaData
                            txtDataRisconto.Active = True

                        Case UID_cmdOk
                            Manage_cmdCaricaProspetto_Click()

                        Case UID_cmdGeneraPN
                            Manage_cmdGeneraPN_Click()
                    End Select

                ' Only after-action events that carry a selection are handled. For the partner
                ' list, columns 0 and 1 of the first selected row fill the code and the name. For
                ' the contract list, the value is read by field name.
                Case BoEventTypes.et_CHOOSE_FROM_LIST
                    Dim dataEvent As ChooseFromListEvent = CType(pVal, ChooseFromListEvent)
                    If dataEvent.BeforeAction = False AndAlso Not dataEvent.SelectedObjects Is Nothing Then
                        Select Case dataEvent.ChooseFromListUID
                            Case UID_CflBP
                                SetUdsValue(Form, UID_txtCodiceBP, dataEvent.SelectedObjects.GetValue(0, 0).ToString)
                                SetUdsValue(Form, UID_txtRagioneSociale, dataEvent.SelectedObjects.GetValue(1, 0).ToString)
                            Case UID_CflContratto
                                SetUdsValue(Form, UID_txtNumeroContratto, dataEvent.SelectedObjects.GetValue("U_NumContratto", 0).ToString)
                        End Select
                    End If

                ' Clearing the partner code also clears the displayed name, so a stale name is not
                ' left next to an empty code.
                Case BoEventTypes.et_VALIDATE
                    Select Case pVal.ItemUID
                        Case UID_txtCodiceBP
                            If txtCodiceBP.Value.Trim = "" Then SetUdsValue(Form, UID_txtRagioneSociale, "")
                    End Select

                Case BoEventTypes.et_FORM_RESIZE
                    SetColumns()

                ' Filters and handlers are removed on unload so a closed form no longer receives
                ' application events.
                Case BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()

            End Select
        End If

    End Sub

    Private Sub SetColumns()

    End Sub

    ''' <summary>
    ''' Returns True in amortization mode regardless of the date field. In date mode an empty date
    ''' shows an error, focuses the field and returns False.
    ''' </summary>
    Private Function ControllaDate() As Boolean
        ControllaDate = True

        If optRiscontoAllaData.Selected AndAlso txtDataRisconto.String = "" Then
            StatusBarMsg("Indicare la data.", SAPbouiCOM.BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            txtDataRisconto.Active = True
            ControllaDate = False
        End If

    End Function

    ''' <summary>
    ''' The journal button is disabled and the stored list cleared before loading. If SetData
    ''' throws, the button stays disabled and no stale data can be posted. It is re-enabled only
    ''' when the completed load was in date mode.
    ''' </summary>
    Private Sub Manage_cmdCaricaProspetto_Click()
        If ControllaDate() Then
            StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

            Try
                Form.Items.Item(UID_cmdGeneraPN).Enabled = False
                Me.ProspettoRiscontoAllaData = Nothing
                SetData()
                Form.Items.Item(UID_cmdGeneraPN).Enabled = optRiscontoAllaData.Selected

                ' Zero rows is reported as a warning rather than an error, since an empty schedule
                ' is a valid result.
                If grdProspetto.Rows.Count = 0 Then
                    StatusBarMsg("Nessun documento trovato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                Else
                    StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
                End If

            Catch ex As Exception
                StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Applies row banding, red text for negative deferrals and a distinct colour for contracts
    ''' marked concluded.
    ''' </summary>
    Private Sub FormattaGriglia(prosp As IList(Of DtoProspettoLeasing))
        Dim grigiotrasparente As Integer = RGB(Color.Azure.R, Color.Azure.G, Color.Azure.B)
        Dim grigio As Integer = RGB(231, 231, 231)
        Dim rosso As Integer = RGB(Color.Red.R, Color.Red.G, Color.Red.B)
        Dim fucsia As Integer = RGB(Color.BlueViolet.R, Color.BlueViolet.G, Color.BlueViolet.B)
        Dim sfondoGrigio As Boolean = True

        Dim j As Integer
        Dim colRisc As Integer
        Dim colNumContr As Integer

        ' Column positions are found by UniqueID and stored one higher, matching the row offset of
        ' line + 1 used below for CommonSetting.
        For j = 0 To grdProspetto.Columns.Count - 1
            If grdProspetto.Columns.Item(j).UniqueID = UID_ColRisconto Then
                colRisc = j + 1
            ElseIf grdProspetto.Columns.Item(j).UniqueID = UID_ColNumContrat Then
                colNumContr = j + 1
            End If
        Next

        With grdProspetto.CommonSetting
            Dim dt As SAPbouiCOM.DataTable = grdProspetto.DataTable
            Form.Freeze(True)
            Try
                Dim line As Integer

                For line = 0 To grdProspetto.Rows.Count - 1

                    ' The band flips only on rows that carry a partner code, so code-less rows
                    ' keep their group's colour. Starting from True, codes on rows 0 and 3 make
                    ' rows 0 to 2 grey and row 3 onward azure.
                    If CStr(dt.GetValue(UID_ColCodiceBP, line)) <> "" Then sfondoGrigio = Not sfondoGrigio

                    If sfondoGrigio Then
                        .SetRowBackColor(line + 1, grigiotrasparente)
                    Else
                        .SetRowBackColor(line + 1, grigio)
                    End If

                    ' A colour value of 0 restores black, so a row refilled with a non-negative
                    ' value loses any earlier red.
                    If CDbl(dt.GetValue(UID_ColRisconto, line)) < 0 Then
                        .SetCellFontColor(line + 1, colRisc, rosso)
                    Else
                        .SetCellFontColor(line + 1, colRisc, 0)
                    End If

                    ' Any item in the loaded list with the same contract number and
                    ' ContrattoConcluso set colours the number. Rows without a number are left
                    ' untouched.
                    Dim curContr As String = CStr(dt.GetValue(UID_ColNumContrat, line))
                    If curContr <> "" Then
                        If prosp.Any(Function(d) d.NumeroContratto = curContr And d.ContrattoConcluso) Then
                            .SetCellFontColor(line + 1, colNumContr, fucsia)
                        Else
                            .SetCellFontColor(line + 1, colNumContr, 0)
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw
            Finally
                Form.Freeze(False)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Requires loaded rows and, through ControllaDate, a date in date mode. The date field is
    ''' parsed and passed to the dialog. The dialog reports its parameters back through OkPremuto.
    ''' </summary>
    Private Sub Manage_cmdGeneraPN_Click()
        If grdProspetto.Rows.Count = 0 Then
            StatusBarMsg("Non è presente nessun contratto.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Exit Sub
        End If

        If ControllaDate() Then
            Dim d As DateTime = StringToDate(txtDataRisconto.String)
            With New frmGeneraPrimaNotaProvvisorie(d)
                .SetOwner(FormUniqueID)
                AddHandler .OkPremuto, AddressOf GeneraPrimeNotaOkPremutoHandler
                .Show()
            End With

        End If
    End Sub

    ''' <summary>
    ''' The handler detaches itself first, so each dialog instance triggers generation at most once.
    ''' </summary>
    Private Sub GeneraPrimeNotaOkPremutoHandler(dataChiusura As Date,
                                                serieChiusura As Integer,
                                                generaPrimaNotaApertura As Boolean,
                                                dataApertura As Date?,
                                                serieApertura As Integer,
                                                contoRisconto As String,
                                                contoRateo As String,
                                                sender As frmGeneraPrimaNotaProvvisorie)

        RemoveHandler sender.OkPremuto, AddressOf GeneraPrimeNotaOkPremutoHandler

        Try
            Form.Freeze(True)
            StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
            ' Errors from generation are caught here, logged and shown, so a failure does not
            ' escape into the event loop.
            DoGeneraPrimeNota(dataChiusura, serieChiusura, generaPrimaNotaApertura, dataApertura, serieApertura, contoRisconto, contoRateo)
            StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Closing entries are always generated from ProspettoRiscontoAllaData. Opening entries follow
    ''' only when requested, and then dataApertura must have a value or .Value throws.
    ''' </summary>
    Private Sub DoGeneraPrimeNota(dataChiusura As Date,
                                  serieChiusura As Integer,
                                  generaPrimaNotaApertura As Boolean,
                                  dataApertura As Date?,
                                  serieApertura As Integer,
                                  contoRisconto As String,
                                  contoRateo As String)

        StatusBarMsg("Generazione prime nota chiusura provvisorie in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        ServiziContrattoLeasing.GeneraPrimaNotaProvvisoriaChiusura(dataChiusura, serieChiusura, contoRisconto, contoRateo, ProspettoRiscontoAllaData)
        If generaPrimaNotaApertura Then
            StatusBarMsg("Generazione prime nota apertura provvisorie in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
            ServiziContrattoLeasing.GeneraPrimaNotaProvvisoriaApertura(dataApertura.Value, serieApertura, contoRisconto, contoRateo, ProspettoRiscontoAllaData)
        End If

    End Sub

    ''' <summary>
    ''' Opens the document list for the contract on a DataTable row. In amortization mode the filter
    ''' is that row's year; in date mode it is the entered date. The unused filter stays Nothing.
    ''' </summary>
    Private Sub VisualizzaDocumentiContratto(riga As Integer)
        Dim NumeroContratto As String
        Dim Anno As Integer?
        Dim DataRisconto As Date?
        Try
            StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

            NumeroContratto = CStr(grdProspetto.DataTable.GetValue(UID_ColNumContrat, riga))
            ' Some grid rows carry no contract number, so the search walks upward to the nearest
            ' row that has one. For example, rows 0 "C1", 1 "" and 2 "" resolve row 2 to "C1". If
            ' none is found, the value stays empty.
            If String.IsNullOrWhiteSpace(NumeroContratto) Then
                For r As Integer = riga - 1 To 0 Step -1
                    NumeroContratto = CStr(grdProspetto.DataTable.GetValue(UID_ColNumContrat, r))
                    If Not String.IsNullOrWhiteSpace(NumeroContratto) Then Exit For
                Next
            End If

            If optPianoAmmortamento.Selected Then
                Anno = CInt(grdProspetto.DataTable.GetValue(UID_ColAnno, riga))
            Else
                DataRisconto = StringToNullableDate(txtDataRisconto.String)
            End If

            Dim Documenti As IList(Of DtoDocumentoLeasing) = ServiziContrattoLeasing.GetDocumentiProspetto(NumeroContratto, Anno, DataRisconto)
            ' Documents are shown in date order, with document number breaking ties between
            ' documents on the same date.
            Documenti = Documenti.OrderBy(Function(Doc) Doc.DocDate).ThenBy(Function(Doc) Doc.DocNum).ToList

            Dim frmDoc = New frmElencoDocumentiLeasing("Documenti contratto " & NumeroContratto, Documenti)
            frmDoc.Show()

            StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

End Class
