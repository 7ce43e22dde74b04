' Shows a modal SAP Business One form that gathers the data for a telematic F24 payment file for a
' VAT settlement, then writes the file on confirmation. The constructor builds the form from an
' XML resource and binds every field to a user data source. It then fills the combos and loads
' stored defaults, together with the company's tax code and name. Field values are read and
' written only through GetUdsValue and SetUdsValue. On OK the dates are checked, a save dialog
' picks the path, form values are copied into ValoriDefault, the file is generated, and the
' incremented progressive number is saved with the defaults. On unload the event filters and
' handlers are removed.
Imports VELLANIA.Common

Partial Friend Class frmLiquidazioneIvaCreaFileF24

    ''' <summary>
    ''' Form type used to create the form and to add and remove its event filter, so every instance
    ''' shares one filter key.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_LIQUIDAZIONE_IVA_CREA_FILE_F24

    ''' <summary>
    ''' Item UIDs of the form XML resource. Each must match an item in that resource, or Items.Item
    ''' fails during SetControls, SetUDSAndBind or the enable/disable steps.
    ''' </summary>
    Private Const UID_txtDataCreazione As String = "1000004"
    Private Const UID_txtCodiceSiaMittente As String = "28"
    Private Const UID_txtCodiceSiaVeicolatore As String = "30"
    Private Const UID_txtContribuente_CodiceFiscale As String = "33"
    Private Const UID_txtContribuente_RagioneSociale As String = "35"
    Private Const UID_txtContribuente_SecondoCodiceFiscale As String = "37"
    Private Const UID_txtContribuente_CodiceIdentificativo As String = "39"
    Private Const UID_chkContribuente_PeriodoImpostaNonAnnoSolare As String = "1000003"
    Private Const UID_txtContribuente_Comune As String = "41"
    Private Const UID_txtContribuente_Provincia As String = "43"
    Private Const UID_txtContribuente_Indirizzo As String = "45"
    Private Const UID_txtPagamento_Data As String = "txtDataPag"
    Private Const UID_cboPagamento_BancaPassiva As String = "cboBanca"
    Private Const UID_txtPagamento_CcAddebito As String = "50"
    Private Const UID_txtPagamento_CIN As String = "52"
    Private Const UID_cboPagamento_Firmatario As String = "cboFirm"
    Private Const UID_cboPagamento_TitolarePagamento As String = "24"
    Private Const UID_txtPagamento_CodiceFiscaleTitolare As String = "48"
    Private Const UID_txtAttestazionePagamento_CodiceFiscale As String = "56"
    Private Const UID_txtAttestazionePagamento_ABI As String = "63"
    Private Const UID_txtAttestazionePagamento_CAB As String = "59"
    Private Const UID_cboDestinatarioStampa_Destinatario As String = "1000008"
    Private Const UID_txtDestinatarioStampa_Denominazione As String = "64"
    Private Const UID_txtDestinatarioStampa_CAP As String = "65"
    Private Const UID_txtDestinatarioStampa_Comune As String = "1000011"
    Private Const UID_txtDestinatarioStampa_Provincia As String = "1000013"
    Private Const UID_txtDestinatarioStampa_Indirizzo As String = "1000015"
    Private Const UID_cmdOk As String = "cmdOk"

    ''' <summary>
    ''' Typed references to the items read directly rather than through data sources, assigned in
    ''' SetControls once the form exists.
    ''' </summary>
    Private txtDataCreazione As SAPbouiCOM.EditText
    Private chkPeriodoImpostaNonAnnoSolare As SAPbouiCOM.CheckBox
    Private txtDataPagamento As SAPbouiCOM.EditText
    Private cboFirmatario As SAPbouiCOM.ComboBox
    Private cboBancaInterna As SAPbouiCOM.ComboBox
    Private cboTitolarePagamento As SAPbouiCOM.ComboBox
    Private cboDestinatario As SAPbouiCOM.ComboBox

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Unique ID of this form instance, compared in the item event so that only this form's events
    ''' are handled.
    ''' </summary>
    Private FormUniqueID As String
    ''' <summary>
    ''' When not empty, events on the owner form are cancelled and focus is sent back here.
    ''' </summary>
    Private _OwnerUID As String = ""

    Private _Liquidazione As BO.LiquidazioneIVA
    ''' <summary>
    ''' Loaded in CaricaValoriDefault, filled by FormToEntity just before the file is generated, and
    ''' saved afterwards with the new progressive number.
    ''' </summary>
    Private ValoriDefault As BO.ValoriDefaultF24Telematico

    ''' <summary>
    ''' The order matters: the form and its bindings must exist before the combos are filled, and
    ''' the combos must be filled before CaricaValoriDefault selects values in them.
    ''' </summary>
    Public Sub New(ByVal liquidazione As BO.LiquidazioneIVA)
        MyBase.New()
        _Liquidazione = liquidazione
        Try
            Me.CreateForm()

            ' Frozen so the many data source and combo updates below do not repaint one by one.
            Me.Form.Freeze(True)

            Me.FormUniqueID = Me.Form.UniqueID

            Me.SetForm()
            Me.SetData()

            Me.CaricaCombo()

            CaricaValoriDefault()

            Me.Form.Freeze(False)
            ' Clears whatever the setup steps left in the status bar.
            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            ' A COMException with ErrorCode -10 is only logged; any other error is also shown in a
            ' message box.
            If Not (TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
        oFormCreationParams = VELLANIA.Common.AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        oFormCreationParams.FormType = FORM_TYPE
        ' The XML layout comes from the project resources and passes through the font-adaptation
        ' helper before the form is created.
        oFormCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.LiqIvaCreaFileF24Telematico)
        oFormCreationParams.UniqueID = AddOn.GenerateFormUID()
        oFormCreationParams.Modality = SAPbouiCOM.BoFormModality.fm_Modal

        Me.Form = VELLANIA.Common.AddOn.sboApp.Forms.AddEx(oFormCreationParams)
    End Sub

    ''' <summary>
    ''' Does nothing when creation failed and Form is Nothing; otherwise centres the form before
    ''' making it visible.
    ''' </summary>
    Public Sub Show()
        If Me.Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the form whose events are blocked while this one is open; see the start of the item
    ''' event.
    ''' </summary>
    Public Sub SetOwner(ByVal ownerUID As String)
        Me._OwnerUID = ownerUID
    End Sub

    ''' <summary>
    ''' Data sources are bound before the typed item references and handlers are set up, so later
    ''' code always finds bound items.
    ''' </summary>
    Private Sub SetForm()
        Me.SetUDSAndBind()
        Me.SetControls()
        Me.SetEventFilters()
        Me.AddHandlers()
        Me.SetPickers()

        ' Disables the form's user settings for this form.
        Me.Form.Settings.Enabled = False
    End Sub

    Private Sub SetPickers()

    End Sub

    ''' <summary>
    ''' Each Specific is cast to the item's UI type, so the UIDs here must point to an edit text, a
    ''' checkbox or a combo as declared.
    ''' </summary>
    Private Sub SetControls()
        txtDataCreazione = Me.Form.Items.Item(UID_txtDataCreazione).Specific
        chkPeriodoImpostaNonAnnoSolare = Me.Form.Items.Item(UID_chkContribuente_PeriodoImpostaNonAnnoSolare).Specific
        txtDataPagamento = Me.Form.Items.Item(UID_txtPagamento_Data).Specific
        cboFirmatario = Me.Form.Items.Item(UID_cboPagamento_Firmatario).Specific
        cboBancaInterna = Me.Form.Items.Item(UID_cboPagamento_BancaPassiva).Specific
        cboTitolarePagamento = Me.Form.Items.Item(UID_cboPagamento_TitolarePagamento).Specific
        cboDestinatario = Me.Form.Items.Item(UID_cboDestinatarioStampa_Destinatario).Specific
    End Sub

    ''' <summary>
    ''' Each item gets its own user data source with a type and maximum length, which limits what
    ''' can be typed. For example, the company name source is 44 characters long, matching the
    ''' truncation in CaricaValoriDefault.
    ''' </summary>
    Private Sub SetUDSAndBind()
        AddOn.AddUDSAndBind(Me.Form, UID_txtDataCreazione, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Me.Form, UID_txtCodiceSiaMittente, "UDS_26", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 5)
        AddOn.AddUDSAndBind(Me.Form, UID_txtCodiceSiaVeicolatore, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 5)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_CodiceFiscale, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 16)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_RagioneSociale, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 44)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_SecondoCodiceFiscale, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 16)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_CodiceIdentificativo, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 2)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_Comune, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 25)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_Provincia, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 2)
        AddOn.AddUDSAndBind(Me.Form, UID_txtContribuente_Indirizzo, "UDS_9", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 35)
        AddOn.AddUDSAndBind(Me.Form, UID_txtPagamento_Data, "UDS_10", SAPbouiCOM.BoDataType.dt_DATE)
        ' The bank combo uses a numeric source because its values are house bank account
        ' AbsoluteEntry keys.
        AddOn.AddUDSAndBind(Me.Form, UID_cboPagamento_BancaPassiva, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER, 10)
        AddOn.AddUDSAndBind(Me.Form, UID_txtPagamento_CcAddebito, "UDS_12", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 12)
        AddOn.AddUDSAndBind(Me.Form, UID_txtPagamento_CIN, "UDS_13", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Me.Form, UID_cboPagamento_Firmatario, "UDS_14", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Me.Form, UID_cboPagamento_TitolarePagamento, "UDS_15", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Me.Form, UID_txtPagamento_CodiceFiscaleTitolare, "UDS_16", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 16)
        AddOn.AddUDSAndBind(Me.Form, UID_txtAttestazionePagamento_CodiceFiscale, "UDS_17", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 16)
        AddOn.AddUDSAndBind(Me.Form, UID_txtAttestazionePagamento_ABI, "UDS_18", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 5)
        AddOn.AddUDSAndBind(Me.Form, UID_txtAttestazionePagamento_CAB, "UDS_19", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 5)
        AddOn.AddUDSAndBind(Me.Form, UID_cboDestinatarioStampa_Destinatario, "UDS_20", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Me.Form, UID_txtDestinatarioStampa_Denominazione, "UDS_21", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 45)
        AddOn.AddUDSAndBind(Me.Form, UID_txtDestinatarioStampa_CAP, "UDS_22", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 5)
        AddOn.AddUDSAndBind(Me.Form, UID_txtDestinatarioStampa_Comune, "UDS_23", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 25)
        AddOn.AddUDSAndBind(Me.Form, UID_txtDestinatarioStampa_Provincia, "UDS_24", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 2)
        AddOn.AddUDSAndBind(Me.Form, UID_txtDestinatarioStampa_Indirizzo, "UDS_25", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 34)

        ' The checkbox is bound to a one-character text source, but its state is read and written
        ' through chkPeriodoImpostaNonAnnoSolare.Checked.
        AddOn.AddUDSAndBind(Me.Form, UID_chkContribuente_PeriodoImpostaNonAnnoSolare, "UDS_27", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SetEventFilters()
        ' Registers all event types for this form type; RemoveFilters undoes it on unload.
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        VELLANIA.Common.AddOn.RemoveEventFilters(Me.FORM_TYPE)
    End Sub

    Private Sub SetData()
    End Sub

    Private Sub CaricaCombo()
        CaricaComboBancaPassiva()
        CaricaComboFirmatario()
        CaricaComboTitolarePagamento()
        CaricaComboDestinatario()
    End Sub

    ''' <summary>
    ''' Walks every house bank account returned by the service and looks up its bank by BankKey for
    ''' the display name. Each found account adds AbsoluteEntry as the value and "bank name [IBAN]"
    ''' as the description. Accounts whose bank is not found are skipped; for example, three
    ''' accounts with the second bank missing give two entries.
    ''' </summary>
    Private Sub CaricaComboBancaPassiva()
        Dim validValues As SAPbouiCOM.ValidValues = Me.cboBancaInterna.ValidValues

        Dim objBanks As SAPbobsCOM.Banks = VELLANIA.Ring.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBanks)

        Dim br As SAPbobsCOM.HouseBankAccounts = Common.Servizi.ServiziHouseBankAccounts.GetAll
        Dim totRows As Integer = br.Browser.RecordCount
        For i As Integer = 1 To totRows
            If objBanks.GetByKey(br.BankKey) Then
                validValues.Add(br.AbsoluteEntry, objBanks.BankName & String.Format(" [{0}]", br.IBAN))
            End If
            ' MoveNext sits outside the If so skipped accounts still advance the browser;
            ' otherwise the loop would test the same record again.
            br.Browser.MoveNext()
        Next
    End Sub

    ''' <summary>
    ''' The codes "0" and "1" are the ones decoded in FormToEntity and encoded in EntityToForm, so
    ''' changing them here requires the same change there.
    ''' </summary>
    Private Sub CaricaComboFirmatario()
        Me.cboFirmatario.ValidValues.Add("0", "Altri casi")
        Me.cboFirmatario.ValidValues.Add("1", "Erede, genitore, tutore o curatore del contribuente ")
    End Sub

    ''' <summary>
    ''' The codes "2" and "3" must match the Select Case in FormToEntity and EntityToForm.
    ''' </summary>
    Private Sub CaricaComboTitolarePagamento()
        With Me.cboTitolarePagamento.ValidValues
            .Add("2", "Contribuente")
            .Add("3", "Azienda mittente")
        End With
    End Sub

    ''' <summary>
    ''' "1" and "2" also drive Manage_ComboDestinatarioSelect and the mapping to
    ''' EnDestinatarioStampa.
    ''' </summary>
    Private Sub CaricaComboDestinatario()
        With Me.cboDestinatario.ValidValues
            .Add("1", "Titolare del c/c di addebito")
            .Add("2", "Indicato di seguito")
        End With
    End Sub


#Region "Gestione AddOn"

    ''' <summary>
    ''' Any event on the owner form is cancelled and focus returns here, keeping the owner unusable
    ''' while this form is open.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If Me._OwnerUID <> "" Then
            If pVal.FormUID = Me._OwnerUID Then
                Me.Form.Select()
                BubbleEvent = False
            End If
        End If

        If pVal.FormUID = FormUniqueID Then
            ' Only after-action events are handled, so OK and combo logic run once the platform
            ' has applied the click or selection.
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        ' Without this, the filter and handlers would keep routing events to a
                        ' form that no longer exists.
                        Me.RemoveFilters()
                        Me.RemoveHandlers()
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOk
                                Me.Manage_cmdOK_Click()
                        End Select
                    Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                        Select Case pVal.ItemUID
                            Case UID_cboPagamento_BancaPassiva
                                Me.Manage_ComboBancaPassivaSelect()
                            Case UID_cboDestinatarioStampa_Destinatario
                                Me.Manage_ComboDestinatarioSelect()
                        End Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected house bank account by its AbsoluteEntry and copies its account number and
    ''' control key into the debit account and CIN fields. If nothing is selected or the key is not
    ''' found, those fields keep their current values. EntityToForm also calls this to refresh those
    ''' fields after restoring the stored account.
    ''' </summary>
    Private Sub Manage_ComboBancaPassivaSelect()
        Try
            If Me.cboBancaInterna.Selected IsNot Nothing Then
                Dim br As SAPbobsCOM.HouseBankAccounts = VELLANIA.Ring.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
                If br.GetByKey(CInt(Me.cboBancaInterna.Selected.Value)) Then
                    SetUdsValue(UID_txtPagamento_CcAddebito, br.AccNo)
                    SetUdsValue(UID_txtPagamento_CIN, br.ControlKey)
                End If
            End If
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.")
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Value "1" clears the five recipient address fields and disables them, while "2" enables them
    ''' for input. Any other value leaves enable at False, which disables the fields without
    ''' clearing them.
    ''' </summary>
    Private Sub Manage_ComboDestinatarioSelect()
        Form.Freeze(True)
        Try
            If Me.cboDestinatario.Selected IsNot Nothing Then
                Dim enable As Boolean
                Select Case Me.cboDestinatario.Selected.Value
                    Case "1"
                        enable = False
                        SetUdsValue(UID_txtDestinatarioStampa_Denominazione, "")
                        SetUdsValue(UID_txtDestinatarioStampa_CAP, "")
                        SetUdsValue(UID_txtDestinatarioStampa_Comune, "")
                        SetUdsValue(UID_txtDestinatarioStampa_Provincia, "")
                        SetUdsValue(UID_txtDestinatarioStampa_Indirizzo, "")
                    Case "2"
                        enable = True
                End Select
                With Me.Form.Items
                    .Item(UID_txtDestinatarioStampa_Denominazione).Enabled = enable
                    .Item(UID_txtDestinatarioStampa_CAP).Enabled = enable
                    .Item(UID_txtDestinatarioStampa_Comune).Enabled = enable
                    .Item(UID_txtDestinatarioStampa_Provincia).Enabled = enable
                    .Item(UID_txtDestinatarioStampa_Indirizzo).Enabled = enable
                End With
            End If
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.")
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            ' Unfreezes in Finally so an error while toggling items cannot leave the form frozen.
            Form.Freeze(False)
        End Try
    End Sub

    Private Function GetUdsValue(itemUID As String) As String
        Return VELLANIA.Common.AddOn.GetUdsValue(Me.Form, itemUID)
    End Function

    Private Sub SetUdsValue(itemUID As String, value As String)
        VELLANIA.Common.AddOn.SetUdsValue(Me.Form, itemUID, value)
    End Sub

    ''' <summary>
    ''' Copies the form into ValoriDefault. The taxpayer tax code and company name are not stored
    ''' there; GeneraFileF24 passes them separately.
    ''' </summary>
    Private Sub FormToEntity()
        ValoriDefault.Intestazione_CodiceSiaMittente = GetUdsValue(UID_txtCodiceSiaMittente)
        ValoriDefault.Intestazione_CodiceSiaVeicolatore = GetUdsValue(UID_txtCodiceSiaVeicolatore)

        ValoriDefault.Contribuente_SecondoCodiceFiscale = GetUdsValue(UID_txtContribuente_SecondoCodiceFiscale)
        ValoriDefault.Contribuente_CodiceIdentificativo = GetUdsValue(UID_txtContribuente_CodiceIdentificativo)
        ' The checkbox means "not calendar year", so its state is inverted into
        ' PeriodoImpostaAnnoSolare.
        ValoriDefault.Contribuente_PeriodoImpostaAnnoSolare = Not Me.chkPeriodoImpostaNonAnnoSolare.Checked
        ValoriDefault.DomicilioFiscale_Comune = GetUdsValue(UID_txtContribuente_Comune)
        ValoriDefault.DomicilioFiscale_Provincia = GetUdsValue(UID_txtContribuente_Provincia)
        ValoriDefault.DomicilioFiscale_Indirizzo = GetUdsValue(UID_txtContribuente_Indirizzo)
        Dim o As String = GetUdsValue(UID_cboPagamento_BancaPassiva)
        ' An empty or non-numeric bank value, such as when no account is selected, is stored as
        ' -1.
        If IsNumeric(o) Then
            ValoriDefault.Pagamento_IdContoBancaInternaPassiva = CInt(o)
        Else
            ValoriDefault.Pagamento_IdContoBancaInternaPassiva = -1
        End If
        ' Any code other than "0" or "1", including an empty selection, becomes NonSpecificato;
        ' the same applies to the two Select Case blocks below.
        Select Case GetUdsValue(UID_cboPagamento_Firmatario)
            Case "0"
                ValoriDefault.Pagamento_Firmatario = BO.ValoriDefaultF24Telematico.EnFirmatario.AltriCasi
            Case "1"
                ValoriDefault.Pagamento_Firmatario = BO.ValoriDefaultF24Telematico.EnFirmatario.EredeGenitoreTutoreCuratore
            Case Else
                ValoriDefault.Pagamento_Firmatario = BO.ValoriDefaultF24Telematico.EnFirmatario.NonSpecificato
        End Select
        Select Case GetUdsValue(UID_cboPagamento_TitolarePagamento)
            Case "2"
                ValoriDefault.Pagamento_TitolarePagamento = BO.ValoriDefaultF24Telematico.EnTitolarePagamento.Contribuente
            Case "3"
                ValoriDefault.Pagamento_TitolarePagamento = BO.ValoriDefaultF24Telematico.EnTitolarePagamento.AziendaMittente
            Case Else
                ValoriDefault.Pagamento_TitolarePagamento = BO.ValoriDefaultF24Telematico.EnTitolarePagamento.NonSpecificato
        End Select
        ValoriDefault.Pagamento_CodiceFiscaleTitolare = GetUdsValue(UID_txtPagamento_CodiceFiscaleTitolare)
        ValoriDefault.AttestazionePagamento_CodiceFiscaleMittente = GetUdsValue(UID_txtAttestazionePagamento_CodiceFiscale)
        ValoriDefault.AttestazionePagamento_AbiMittente = GetUdsValue(UID_txtAttestazionePagamento_ABI)
        ValoriDefault.AttestazionePagamento_CabMittente = GetUdsValue(UID_txtAttestazionePagamento_CAB)
        Select Case GetUdsValue(UID_cboDestinatarioStampa_Destinatario)
            Case "1"
                ValoriDefault.AttestazionePagamento_DestinatarioStampa_Destinatario = BO.ValoriDefaultF24Telematico.EnDestinatarioStampa.TitolareContoAddebito
            Case "2"
                ValoriDefault.AttestazionePagamento_DestinatarioStampa_Destinatario = BO.ValoriDefaultF24Telematico.EnDestinatarioStampa.IndicatoSeguito
            Case Else
                ValoriDefault.AttestazionePagamento_DestinatarioStampa_Destinatario = BO.ValoriDefaultF24Telematico.EnDestinatarioStampa.NonSpecificato
        End Select
        ValoriDefault.AttestazionePagamento_DestinatarioStampa_Denominazione = GetUdsValue(UID_txtDestinatarioStampa_Denominazione)
        ValoriDefault.AttestazionePagamento_DestinatarioStampa_CAP = GetUdsValue(UID_txtDestinatarioStampa_CAP)
        ValoriDefault.AttestazionePagamento_DestinatarioStampa_Comune = GetUdsValue(UID_txtDestinatarioStampa_Comune)
        ValoriDefault.AttestazionePagamento_DestinatarioStampa_Provincia = GetUdsValue(UID_txtDestinatarioStampa_Provincia)
        ValoriDefault.AttestazionePagamento_DestinatarioStampa_Indirizzo = GetUdsValue(UID_txtDestinatarioStampa_Indirizzo)
    End Sub

    ''' <summary>
    ''' Inverse of FormToEntity, used only when stored defaults exist.
    ''' </summary>
    Private Sub EntityToForm()
        SetUdsValue(UID_txtCodiceSiaMittente, ValoriDefault.Intestazione_CodiceSiaMittente)
        SetUdsValue(UID_txtCodiceSiaMittente, ValoriDefault.Intestazione_CodiceSiaMittente)
        SetUdsValue(UID_txtCodiceSiaVeicolatore, ValoriDefault.Intestazione_CodiceSiaVeicolatore)

        SetUdsValue(UID_txtContribuente_SecondoCodiceFiscale, ValoriDefault.Contribuente_SecondoCodiceFiscale)
        SetUdsValue(UID_txtContribuente_CodiceIdentificativo, ValoriDefault.Contribuente_CodiceIdentificativo)
        Me.chkPeriodoImpostaNonAnnoSolare.Checked = Not ValoriDefault.Contribuente_PeriodoImpostaAnnoSolare
        SetUdsValue(UID_txtContribuente_Comune, ValoriDefault.DomicilioFiscale_Comune)
        SetUdsValue(UID_txtContribuente_Provincia, ValoriDefault.DomicilioFiscale_Provincia)
        SetUdsValue(UID_txtContribuente_Indirizzo, ValoriDefault.DomicilioFiscale_Indirizzo)

        ' The stored account key is put in the combo's data source, then the selection handler
        ' refills the debit account and CIN from that bank account.
        SetUdsValue(UID_cboPagamento_BancaPassiva, ValoriDefault.Pagamento_IdContoBancaInternaPassiva)
        Manage_ComboBancaPassivaSelect()
        Select Case ValoriDefault.Pagamento_Firmatario
            Case BO.ValoriDefaultF24Telematico.EnFirmatario.AltriCasi
                SetUdsValue(UID_cboPagamento_Firmatario, "0")
            Case BO.ValoriDefaultF24Telematico.EnFirmatario.EredeGenitoreTutoreCuratore
                SetUdsValue(UID_cboPagamento_Firmatario, "1")
            Case Else
                SetUdsValue(UID_cboPagamento_Firmatario, "")
        End Select
        Select Case ValoriDefault.Pagamento_TitolarePagamento
            Case BO.ValoriDefaultF24Telematico.EnTitolarePagamento.Contribuente
                SetUdsValue(UID_cboPagamento_TitolarePagamento, "2")
            Case BO.ValoriDefaultF24Telematico.EnTitolarePagamento.AziendaMittente
                SetUdsValue(UID_cboPagamento_TitolarePagamento, "3")
            Case Else
                SetUdsValue(UID_cboPagamento_TitolarePagamento, "")
        End Select
        SetUdsValue(UID_txtPagamento_CodiceFiscaleTitolare, ValoriDefault.Pagamento_CodiceFiscaleTitolare)
        SetUdsValue(UID_txtAttestazionePagamento_CodiceFiscale, ValoriDefault.AttestazionePagamento_CodiceFiscaleMittente)
        SetUdsValue(UID_txtAttestazionePagamento_ABI, ValoriDefault.AttestazionePagamento_AbiMittente)
        SetUdsValue(UID_txtAttestazionePagamento_CAB, ValoriDefault.AttestazionePagamento_CabMittente)
        ' NonSpecificato has no case here, so the combo keeps its current value.
        Select Case ValoriDefault.AttestazionePagamento_DestinatarioStampa_Destinatario
            Case BO.ValoriDefaultF24Telematico.EnDestinatarioStampa.TitolareContoAddebito
                SetUdsValue(UID_cboDestinatarioStampa_Destinatario, "1")
            Case BO.ValoriDefaultF24Telematico.EnDestinatarioStampa.IndicatoSeguito
                SetUdsValue(UID_cboDestinatarioStampa_Destinatario, "2")
        End Select
        ' Enablement is set before the address values are written. The stored address values below
        ' are then written whatever the selected recipient is.
        Manage_ComboDestinatarioSelect()
        SetUdsValue(UID_txtDestinatarioStampa_Denominazione, ValoriDefault.AttestazionePagamento_DestinatarioStampa_Denominazione)
        SetUdsValue(UID_txtDestinatarioStampa_CAP, ValoriDefault.AttestazionePagamento_DestinatarioStampa_CAP)
        SetUdsValue(UID_txtDestinatarioStampa_Comune, ValoriDefault.AttestazionePagamento_DestinatarioStampa_Comune)
        SetUdsValue(UID_txtDestinatarioStampa_Provincia, ValoriDefault.AttestazionePagamento_DestinatarioStampa_Provincia)
        SetUdsValue(UID_txtDestinatarioStampa_Indirizzo, ValoriDefault.AttestazionePagamento_DestinatarioStampa_Indirizzo)
    End Sub


    ''' <summary>
    ''' Only the creation and payment dates are required here; on failure the status bar names the
    ''' missing date, focus moves to it, and False stops the OK flow.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        If String.IsNullOrWhiteSpace(Me.txtDataCreazione.String) Then
            AddOn.StatusBarMsg("Indicare la data di creazione.")
            Me.txtDataCreazione.Active = True
            Return False
        End If
        If String.IsNullOrWhiteSpace(Me.txtDataPagamento.String) Then
            AddOn.StatusBarMsg("Indicare la data del pagamento.")
            Me.txtDataPagamento.Active = True
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs only when ControllaDati passes. A ValidationException is shown in the status bar
    ''' without logging, while any other error is logged and shown in a message box. The form closes
    ''' only when no exception occurred.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        If Me.ControllaDati Then
            Dim success As Boolean
            Dim nomeFileGenerato As String = ""
            Try
                Me.Form.Freeze(True)
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                nomeFileGenerato = GeneraFileF24()

                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                success = True
            Catch exBus As Servizi.ValidationException
                AddOn.StatusBarMsg(exBus.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Catch ex As Exception
                AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message)
            Finally
                Me.Form.Freeze(False)
            End Try
            If success Then
                sboApp.MessageBox(String.Format("Generato file: {0}", nomeFileGenerato))
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a save dialog restricted to .F24 files, asking before overwriting, with a suggested
    ''' name built from the settlement and the progressive number. It returns the dialog's FileName
    ''' after it closes.
    ''' </summary>
    Private Function SceltaPercorsoFile(ByVal progressivo As Integer) As String
        Dim nomeFile As String = ""
        Using gfn As New Common.GetFileName(Common.SBOPlugins.Enumerations.eFileDialog.Save)
            gfn.AddExtension = True
            gfn.DefaultExt = "F24"
            gfn.Filter = "F24 files (*.F24)|*.F24"
            gfn.OverwritePrompt = True
            gfn.Title = "Indicare la cartella di salvataggio"

            gfn.FileName = Servizi.ServiziLiquidazioneIva.F24Telematico.BuildFileName(_Liquidazione, progressivo)
            gfn.ShowDialog()
            nomeFile = gfn.FileName
        End Using
        Return nomeFile
    End Function

    ''' <summary>
    ''' The new progressive number is the stored one plus one; for example, a stored 7 builds and
    ''' generates file number 8. It is saved only after GeneraFile returns, so a failed generation
    ''' leaves 7 stored and a retry reuses 8. An empty path skips generation and saving.
    ''' </summary>
    Private Function GeneraFileF24() As String
        Dim progressivo As Integer = ValoriDefault.Progressivo + 1

        Dim fileName As String = SceltaPercorsoFile(progressivo)

        If Not String.IsNullOrWhiteSpace(fileName) Then
            ' ControllaDati has already ensured both date strings are not empty.
            Dim dataCreazione As DateTime = AddOn.StringToDate(Me.txtDataCreazione.String)
            Dim dataPagamento As DateTime = AddOn.StringToDate(Me.txtDataPagamento.String)

            ' The form must be copied into ValoriDefault before generation so that the file and
            ' the saved defaults both reflect the current input.
            Me.FormToEntity()
            Servizi.ServiziLiquidazioneIva.F24Telematico.GeneraFile( _
                            _Liquidazione, _
                            dataCreazione, _
                            fileName, _
                            ValoriDefault, _
                            AddOn.GetUdsValue(Me.Form, UID_txtContribuente_CodiceFiscale), _
                            AddOn.GetUdsValue(Me.Form, UID_txtContribuente_RagioneSociale), _
                            progressivo, _
                            dataPagamento)
            ValoriDefault.Progressivo = progressivo
            SalvaValoriDefault()
        End If

        Return fileName
    End Function


    ''' <summary>
    ''' If the service returns the unknown-defaults type, the fields stay empty instead of being
    ''' filled by EntityToForm. The creation date is always set to today, and the tax code and
    ''' company name always come from the company's admin info, not from the stored defaults.
    ''' </summary>
    Private Sub CaricaValoriDefault()
        Me.ValoriDefault = Servizi.ServiziValoriDefaultF24Telematico.GetValori()
        If Not TypeOf (ValoriDefault) Is BO.ValoriDefaultF24TelematicoSconosciuto Then
            Me.EntityToForm()
        End If
        Me.txtDataCreazione.String = AddOn.DateToString(DateTime.Today)

        Dim companyService As SAPbobsCOM.ICompanyService = Company.GetCompanyService()
        Dim oAdminInfo As SAPbobsCOM.AdminInfo = companyService.GetAdminInfo()
        SetUdsValue(UID_txtContribuente_CodiceFiscale, oAdminInfo.FederalTaxID2)
        ' Pads, cuts and trims the name to at most 44 characters: a 50-character name keeps its
        ' first 44, and a 10-character name comes back unchanged after TrimEnd.
        SetUdsValue(UID_txtContribuente_RagioneSociale, oAdminInfo.CompanyName.PadRight(44).Substring(0, 44).TrimEnd)
    End Sub

    ''' <summary>
    ''' Persists ValoriDefault, including the new progressive number; called only after a file has
    ''' been generated.
    ''' </summary>
    Private Sub SalvaValoriDefault()
        Servizi.ServiziValoriDefaultF24Telematico.SalvaValori(Me.ValoriDefault)
    End Sub


#End Region

    ''' <summary>
    ''' Closing the form raises the unload event, where the item event removes the filters and
    ''' handlers.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

End Class
