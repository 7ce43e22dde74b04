' Builds a dialog that prints the Mastrini contabili report over a range of business partner or
' G/L account codes and a posting-date range. The constructor creates the form from an embedded
' XML resource, binds user data sources, registers the event filter and handlers, and sets up the
' choose-from-lists. From then on the item-event handler drives everything. The two option buttons
' swap which lists, link targets and key alias the code fields use. The OK button validates the
' input, asks ServiziMastriniContabili for a Crystal report and previews it, relaying the
' service's progress events to the status bar, while a separate series dialog can replace the
' numbering-series filter passed to that report.
Imports System.Runtime.InteropServices
Imports VELLANIA.Ring.Servizi
Imports CrystalDecisions.CrystalReports.Engine
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Partial Public Class frmStampaMastriniContabili

    ''' <summary>
    ''' Used both as the form type at creation and as the key for registering and removing the event
    ''' filter, so these uses must stay in agreement.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_STAMPA_MASTRINI_CONTABILI
    Private Const UID_optBP As String = "optBP"
    Private Const UID_optConto As String = "optConto"
    Private Const UID_lblCodice As String = "lblCodice"
    Private Const UID_lnkCodiceDa As String = "lnkCodiceD"
    Private Const UID_lnkCodiceA As String = "lnkCodiceA"
    Private Const UID_txtCodiceDa As String = "txtCodiceD"
    Private Const UID_txtCodiceA As String = "txtCodiceA"
    Private Const UID_txtDataDa As String = "txtDataDa"
    Private Const UID_txtDataA As String = "txtDataA"
    Private Const UID_chkSoloPartiteAperte As String = "chkSoloPA"
    Private Const UID_CFL_BP_DA As String = "CFL_BPD"
    Private Const UID_CFL_BP_A As String = "CFL_BPA"
    Private Const UID_CFL_CONTO_DA As String = "CFL_ContoD"
    Private Const UID_CFL_CONTO_A As String = "CFL_ContoA"
    Private Const UID_cmdOk As String = "cmdOk"
    ''' <summary>
    ''' Item UID of the button that opens the numbering-series dialog; compared against pVal.ItemUID
    ''' in the event handler.
    ''' </summary>
    Private Const UID_cmdRangeNumerazione As String = "18"

    Private optBP As SAPbouiCOM.OptionBtn
    Private optConto As SAPbouiCOM.OptionBtn
    Private lnkCodiceDa As SAPbouiCOM.LinkedButton
    Private lnkCodiceA As SAPbouiCOM.LinkedButton
    Private txtCodiceDa As SAPbouiCOM.EditText
    Private txtCodiceA As SAPbouiCOM.EditText
    Private lblCodice As SAPbouiCOM.StaticText
    Private txtDataDa As SAPbouiCOM.EditText
    Private txtDataA As SAPbouiCOM.EditText
    Private chkSoloPartiteAperte As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Keeps the generated unique ID so the item-event handler can ignore events raised by other
    ''' open copies of the same form type.
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' Numbering-series filter handed to the report service; it starts empty and is replaced as a
    ''' whole whenever the series dialog confirms a choice.
    ''' </summary>
    Private ListaSerieFiltro As IList(Of Integer) = New List(Of Integer)

#Region "Costruttore"

    ''' <summary>
    ''' The form is frozen during setup so controls are configured out of sight, then the status bar
    ''' is cleared. Any failure is logged, and every exception except a COMException with error code
    ''' -10 is also shown in a message box. If AddEx throws, Form stays Nothing, which Show checks.
    ''' </summary>
    Public Sub New()
        Try
            CreateForm()

            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()

            Form.Freeze(False)

            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            If Not TypeOf (ex) Is COMException OrElse Not CType(ex, COMException).ErrorCode = -10 Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()), 1, "Ok", "", "")
            End If
        End Try
    End Sub

#End Region

#Region "Gestione Form"

    Private Sub CreateForm()
        Dim oCreationPackage As SAPbouiCOM.FormCreationParams
        oCreationPackage = CType(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
        oCreationPackage.FormType = FORM_TYPE
        oCreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.StampaMastriniContabili)
        oCreationPackage.UniqueID = GenerateFormUID()

        Form = sboApp.Forms.AddEx(oCreationPackage)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Data sources are bound before SetControls reads the items, and SetCflsConditions runs after
    ''' SetControls has switched the code fields to the initial BP lists.
    ''' </summary>
    Private Sub SetForm()
        SetUDSAndBind()
        SetControls()
        SetEventFilters()
        AddHandlers()
        SetCflsConditions()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        optBP = Form.Items.Item(UID_optBP).Specific
        optConto = Form.Items.Item(UID_optConto).Specific
        lblCodice = Form.Items.Item(UID_lblCodice).Specific
        lnkCodiceDa = Form.Items.Item(UID_lnkCodiceDa).Specific
        lnkCodiceA = Form.Items.Item(UID_lnkCodiceA).Specific
        txtCodiceDa = Form.Items.Item(UID_txtCodiceDa).Specific
        txtCodiceA = Form.Items.Item(UID_txtCodiceA).Specific
        txtDataDa = Form.Items.Item(UID_txtDataDa).Specific
        txtDataA = Form.Items.Item(UID_txtDataA).Specific
        chkSoloPartiteAperte = Form.Items.Item(UID_chkSoloPartiteAperte).Specific

        ' Grouping makes the two option buttons mutually exclusive; BP mode is selected first and
        ' SetCflBP follows so the code fields match that initial mode.
        optConto.GroupWith(UID_optBP)
        optBP.Selected = True

        SetCflBP()
    End Sub

    Private Sub SetUDSAndBind()
        ' Code fields get 15-character text sources; the option buttons and the check box each get
        ' a 1-character source.
        AddUDSAndBind(Form, UID_txtCodiceDa, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_txtDataDa, "UDS_2", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_txtDataA, "UDS_3", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_optBP, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_optConto, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkSoloPartiteAperte, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_txtCodiceA, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetCflsConditions()
        SetCflContoConditions(UID_CFL_CONTO_DA)
        SetCflContoConditions(UID_CFL_CONTO_A)
    End Sub

    ''' <summary>
    ''' Adds a Postable = Y condition to an account choose-from-list so that only postable accounts
    ''' are offered; the BP lists get no extra condition. It runs once per list at setup, and each
    ''' call appends a condition to the list's existing set.
    ''' </summary>
    Private Sub SetCflContoConditions(cflUID As String)
        Dim cflConto As SAPbouiCOM.ChooseFromList = Form.ChooseFromLists.Item(cflUID)
        Dim cons As SAPbouiCOM.Conditions = cflConto.GetConditions
        Dim con As SAPbouiCOM.Condition
        con = cons.Add()
        con.Alias = "Postable"
        con.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        con.CondVal = "Y"
        cflConto.SetConditions(cons)
    End Sub

#End Region

#Region "Gestione eventi"

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' The filter is registered per form type, so events from other copies of this form also
        ' arrive here; only after-action events of this instance are handled.
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_optBP
                            SetCflBP()
                        Case UID_optConto
                            SetCflConto()
                        Case UID_cmdOk
                            Manage_cmdOK_Click()
                        Case UID_cmdRangeNumerazione
                            Manage_cmdRangeNumerazione_Click()
                    End Select
                ' On unload the filter and handlers are unregistered, so a closed form stops
                ' receiving application events.
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()
                Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                    Dim cfe As SAPbouiCOM.ChooseFromListEvent = pVal
                    ' SelectedObjects is Nothing when the user closes the list without choosing.
                    ' Only the first selected row (index 0) is used, read under the alias the
                    ' field currently holds (CardCode in BP mode, AcctCode in account mode), and
                    ' the value is written into the field's data source rather than the control.
                    If cfe.BeforeAction = False AndAlso cfe.SelectedObjects IsNot Nothing Then
                        Dim cflID As String = cfe.ChooseFromListUID
                        Select Case cflID
                            ' The start lists of both modes fill the start field, and the end
                            ' lists of both modes fill the end field.
                            Case UID_CFL_CONTO_DA, UID_CFL_BP_DA
                                AddOn.SetUdsValue(Form, UID_txtCodiceDa, cfe.SelectedObjects.GetValue(txtCodiceDa.ChooseFromListAlias, 0).ToString())
                            Case UID_CFL_CONTO_A, UID_CFL_BP_A
                                AddOn.SetUdsValue(Form, UID_txtCodiceA, cfe.SelectedObjects.GetValue(txtCodiceA.ChooseFromListAlias, 0).ToString())
                        End Select
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Switches the code fields to business-partner lookup, changing label, link target, list and
    ''' key alias together so a picked row's value matches the linked object. Codes already entered
    ''' are kept when the mode changes.
    ''' </summary>
    Private Sub SetCflBP()
        lblCodice.Caption = "Codice BP"
        lnkCodiceDa.LinkedObject = SAPbouiCOM.BoLinkedObject.lf_BusinessPartner
        lnkCodiceA.LinkedObject = SAPbouiCOM.BoLinkedObject.lf_BusinessPartner
        txtCodiceDa.ChooseFromListUID = UID_CFL_BP_DA
        txtCodiceDa.ChooseFromListAlias = "CardCode"
        txtCodiceA.ChooseFromListUID = UID_CFL_BP_A
        txtCodiceA.ChooseFromListAlias = "CardCode"
    End Sub

    Private Sub SetCflConto()
        lblCodice.Caption = "Codice Conto"
        lnkCodiceDa.LinkedObject = SAPbouiCOM.BoLinkedObject.lf_GLAccounts
        lnkCodiceA.LinkedObject = SAPbouiCOM.BoLinkedObject.lf_GLAccounts
        txtCodiceDa.ChooseFromListUID = UID_CFL_CONTO_DA
        txtCodiceDa.ChooseFromListAlias = "AcctCode"
        txtCodiceA.ChooseFromListUID = UID_CFL_CONTO_A
        txtCodiceA.ChooseFromListAlias = "AcctCode"
    End Sub

    ''' <summary>
    ''' Runs only if validation passes. The form stays frozen while the report is built, and Finally
    ''' unfreezes it even when Stampa throws; in that case the error is logged and shown.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        If ControllaDati() Then
            Try
                Form.Freeze(True)
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Stampa()
                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message, 1, "Ok", "", "")
            Finally
                Form.Freeze(False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks the start code, then the end code, then the start date, stopping at the first gap and
    ''' focusing that field. The end date is optional: when it is blank, Stampa passes Nothing. The
    ''' date is tested through String, the displayed text, rather than Value.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        If String.IsNullOrWhiteSpace(txtCodiceDa.Value) Then
            StatusBarMsg("Selezionare il codice del BP o del conto iniziale.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtCodiceDa.Active = True
            Return False
        End If

        If String.IsNullOrWhiteSpace(txtCodiceA.Value) Then
            StatusBarMsg("Selezionare il codice del BP o del conto finale.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtCodiceA.Active = True
            Return False
        End If

        If txtDataDa.String = "" Then
            StatusBarMsg("Indicare la data di registrazione iniziale.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataDa.Active = True
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens the series dialog seeded with the current filter. The dialog is not waited on; the
    ''' filter changes only later, when its OkPremuto event fires.
    ''' </summary>
    Private Sub Manage_cmdRangeNumerazione_Click()
        Try
            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Dim frmSceltaSerie As frmSceltaSerieNumerazione = New frmSceltaSerieNumerazione(ListaSerieFiltro)
            AddHandler frmSceltaSerie.OkPremuto, AddressOf SceltaSerieOkPremutoHandler
            frmSceltaSerie.Show()
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString(), 1, "Ok", "", "")
            ServiziLog.LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unsubscribes first so each dialog instance updates the filter at most once, then adopts the
    ''' dialog's list as the new filter.
    ''' </summary>
    Private Sub SceltaSerieOkPremutoHandler(serieSelezionate As IList(Of Integer), sender As frmSceltaSerieNumerazione)
        RemoveHandler sender.OkPremuto, AddressOf SceltaSerieOkPremutoHandler
        Me.ListaSerieFiltro = serieSelezionate
    End Sub

    ''' <summary>
    ''' Example: with the start date filled and the end date blank, dataFine stays Nothing.
    ''' optBP.Selected tells the service whether the codes are partners or accounts. The service's
    ''' events are reached through the type, so the handlers are attached only for this call and
    ''' detached in Finally; otherwise each print would add another set. Exceptions are rethrown to
    ''' Manage_cmdOK_Click for reporting.
    ''' </summary>
    Private Sub Stampa()
        Dim dataInizio As DateTime = AddOn.StringToDate(txtDataDa.String)
        Dim dataFine As DateTime? = Nothing
        If txtDataA.String.Trim() <> "" Then
            dataFine = AddOn.StringToDate(txtDataA.String)
        End If

        AddHandler ServiziMastriniContabili.RigaCaricata, AddressOf RigaCaricataHandler
        AddHandler ServiziMastriniContabili.RigaSaldiInizialiCaricata, AddressOf RigaSaldiInizialiCaricataHandler
        AddHandler ServiziMastriniContabili.CaricamentoReport, AddressOf CaricamentoReportHandler
        Dim rpt As ReportDocument
        Try
            rpt = ServiziMastriniContabili.GetReport(txtCodiceDa.Value, txtCodiceA.Value, dataInizio, dataFine,
                                                     chkSoloPartiteAperte.Checked, optBP.Selected, ListaSerieFiltro)
            StampaMastrini(rpt, "Mastrini contabili")
        Catch ex As Exception
            Throw
        Finally
            RemoveHandler ServiziMastriniContabili.RigaCaricata, AddressOf RigaCaricataHandler
            RemoveHandler ServiziMastriniContabili.RigaSaldiInizialiCaricata, AddressOf RigaSaldiInizialiCaricataHandler
            RemoveHandler ServiziMastriniContabili.CaricamentoReport, AddressOf CaricamentoReportHandler
        End Try
    End Sub

    Private Sub StampaMastrini(rpt As ReportDocument, titolo As String)
        UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo)
    End Sub

#End Region

#Region "Eventi servizi"

    ''' <summary>
    ''' Updates the status bar only on multiples of 1000 rows (for 2500 rows, at 1000 and 2000 but
    ''' not at 1500), then discards pending timer window messages.
    ''' </summary>
    Private Shared Sub RigaCaricataHandler(righeCaricate As Long, righeTotali As Long)
        If righeCaricate Mod 1000 = 0 Then
            StatusBarMsg($"Operazione in corso ({righeCaricate}/{righeTotali})...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
        End If
    End Sub

    ''' <summary>
    ''' A call with both counts at 0 marks the start of the opening-balance pass and shows a message
    ''' without numbers. Later calls follow the same every-1000-rows rule as RigaCaricataHandler.
    ''' </summary>
    Private Shared Sub RigaSaldiInizialiCaricataHandler(righeCaricate As Long, righeTotali As Long)
        If righeCaricate = 0 And righeTotali = 0 Then
            StatusBarMsg($"Calcolo saldi iniziali in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
        Else
            If righeCaricate Mod 1000 = 0 Then
                StatusBarMsg($"Calcolo saldi iniziali in corso ({righeCaricate}/{righeTotali})...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
            End If
        End If
    End Sub

    Private Sub CaricamentoReportHandler()
        StatusBarMsg($"Caricamento report in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
    End Sub

#End Region

#Region "Fine Programma"

    ''' <summary>
    ''' Closing raises the unload event, and the item-event handler responds by removing the filter
    ''' and handlers.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class
