' Drives the form that computes, saves and prints a periodic VAT settlement for a chosen year,
' period and date type. The constructor builds the form from an XML resource, binds each item to a
' column of a user-defined table, and fills the combos. In add mode, combo selections call
' ServiziLiquidazioneIva to compute a LiquidazioneIVA entity, which is written into the bound data
' source. Edits to the adjustment fields are read back into that entity so the totals refresh. The
' LiqIva field is the shared state: it is set by calculation, by loading a saved record or by a
' reprint, and cleared on delete. Data events validate and key a new record before it is added,
' then print it after it is saved. The button combo runs F24 file creation or generates a
' provisional journal entry from the same entity.
Imports System.Runtime.InteropServices
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.Servizi
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class frmLiquidazioneIVA

    '//Valore in MenuUID
    '//Valore in ItemUID
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_LIQUIDAZIONE_IVA '//FIN-UID
    ''' <summary>
    ''' Every bound item reads and writes through this table; each AddUDSAndBind, GetUdsDbValue and
    ''' SetUdsDbValue call below passes it.
    ''' </summary>
    Private Const TABLE_NAME As String = "@BRABENEX_LIQIVA"
    ''' <summary>
    ''' Passed as the form's object type in CreateForm, so the form's add, update, delete and load
    ''' operations raise the data events handled in SBO_Application_FormDataEvent.
    ''' </summary>
    Private UDO_ID As String = "BRABENEX_LiqIva"

#Region "ID Oggetti"

    ''' <summary>
    ''' Section-title labels; SetLabelsTextStyle underlines each of them.
    ''' </summary>
    Private Const UID_lblPeriodo As String = "11"
    Private Const UID_lblValori As String = "8"
    Private Const UID_lblInfoPagamento As String = "1000004"
    Private Const UID_lblPlafond As String = "68"
    Private Const UID_lblPagine As String = "69"
    Private Const UID_lblAvvisi As String = "1000001"

    ''' <summary>
    ''' Bound to the table's Code column. It is the browse key for record navigation and the key
    ''' passed to LiquidazioneIvaDM.GetByKey.
    ''' </summary>
    Private Const UID_txtCode As String = "txtCode"
    Private Const UID_txtAnno As String = "txtAnno"
    ''' <summary>
    ''' The year combo's item UID is "cboPC". Both this combo and txtAnno are bound to U_Anno, so
    ''' both always show the same year.
    ''' </summary>
    Private Const UID_cboAnno As String = "cboPC"
    Private Const UID_cboPeriodo As String = "cboPeriodo"
    Private Const UID_cboTipoData As String = "cboTipData"

    ''' <summary>
    ''' Value fields come in pairs: the names ending in Debito and Credito map to columns ending in
    ''' D and C. They are filled from the computed entity in EntityToForm.
    ''' </summary>
    Private Const UID_txtIvaVenditeDebito As String = "12"
    Private Const UID_txtIvaVenditeCredito As String = "13"
    Private Const UID_txtScissionePagamentiCredito As String = "100"
    Private Const UID_txtIvaVenditeDifferitaDebito As String = "15"
    Private Const UID_txtIvaVenditeDifferitaCredito As String = "16"
    Private Const UID_txtIvaCorrispettiviDebito As String = "18"
    Private Const UID_txtIvaCorrispettiviCredito As String = "19"
    Private Const UID_txtIvaAcquistiDebito As String = "21"
    Private Const UID_txtIvaAcquistiCredito As String = "22"
    Private Const UID_txtIvaAcquistiDifferitaDebito As String = "24"
    Private Const UID_txtIvaAcquistiDifferitaCredito As String = "25"
    Private Const UID_txtIvaCeeDebito As String = "27"
    Private Const UID_txtIvaCeeCredito As String = "28"
    Private Const UID_txtIvaAutofattureDebito As String = "30"
    Private Const UID_txtIvaAutofattureCredito As String = "31"
    Private Const UID_txtIvaArt74Debito As String = "92"
    Private Const UID_txtIvaArt74Credito As String = "93"
    Private Const UID_txtIvaReverseChargeDebito As String = "97"
    Private Const UID_txtIvaReverseChargeCredito As String = "98"
    ''' <summary>
    ''' From here through RimborsoCompensazione, most fields are adjustments the user can type.
    ''' FormToEntity copies them into LiqIva, and they are locked once a saved record is loaded.
    ''' </summary>
    Private Const UID_txtErroreMesePrecedenteDebito As String = "33"
    Private Const UID_txtErroreMesePrecedenteCredito As String = "34"
    Private Const UID_txtMesePrecedenteCredito As String = "37"
    Private Const UID_txtNonPagatoMesePrecedenteDebito As String = "39"
    Private Const UID_txtAnnoPrecedenteCredito As String = "43"
    Private Const UID_txtAccontoVersatoCredito As String = "46"
    Private Const UID_txtVariazioniDebito As String = "48"
    Private Const UID_txtVariazioniCredito As String = "49"
    Private Const UID_txtDescrizioneVariazioni As String = "52"
    Private Const UID_txtRimborsoCompensazioneDebito As String = "102"
    ''' <summary>
    ''' Totals are written only by RebindTotali, after the user's adjustments have been pushed into
    ''' the entity.
    ''' </summary>
    Private Const UID_txtSommaDebito As String = "53"
    Private Const UID_txtSommaCredito As String = "54"
    Private Const UID_txtPercInteresseTrimestrale As String = "56"
    Private Const UID_txtImportoInteresseTrimestraleDebito As String = "58"
    Private Const UID_txtTotaleImpostaDebito As String = "60"
    Private Const UID_txtTotaleImpostaCredito As String = "77"
    Private Const UID_txtAvvisi As String = "79"
    Private Const UID_txtImportoPagato As String = "74"
    Private Const UID_txtDataPagamento As String = "61"
    Private Const UID_txtMotivoPagamento As String = "63"
    Private Const UID_txtUfficioImposte As String = "65"
    Private Const UID_txtModalitaPagamento As String = "67"

    ''' <summary>
    ''' Page numbers are shown but not typed during entry. Only the last page can be unlocked, on a
    ''' loaded record that the service reports as modifiable.
    ''' </summary>
    Private Const UID_txtPrimaPagina As String = "71"
    Private Const UID_txtUltimaPagina As String = "73"

    Private Const UID_txtPlafondIniziale As String = "82"
    Private Const UID_txtPlafondResiduo As String = "90"
    Private Const UID_txtPlafondValAcq As String = "84"
    Private Const UID_txtPlafondValGrp1 As String = "86"
    Private Const UID_txtPlafondValGrp2 As String = "88"
    ''' <summary>
    ''' Holds "R" or "D". These codes must match LoadCombo, DataCalcoloPlafondToForm and
    ''' UdsDataCalcoloPlafondToEnum.
    ''' </summary>
    Private Const UID_cboPlafondDataCalcolo As String = "94"

    Private Const UID_bcoFunzioni As String = "bcoFunzion"
    ''' <summary>
    ''' These values are the keys Manage_Funzioni_Click switches on to choose the action.
    ''' </summary>
    Private Const UID_bcoFunzioni_CreaFileF24_Value As String = "1"
    Private Const UID_bcoFunzioni_CreaPNGiroconto_Value As String = "2"

#End Region

#Region "Controls"

    ''' <summary>
    ''' Cached in SetControls so later code can read Selected and Value without looking the items up
    ''' again.
    ''' </summary>
    Private cboAnno As SAPbouiCOM.ComboBox
    Private cboPeriodo As SAPbouiCOM.ComboBox
    Private cboTipoData As SAPbouiCOM.ComboBox
    Private cboDataCalcoloPlafond As SAPbouiCOM.ComboBox

    '////////////Accesso particolare per focus
    Private WithEvents bcoFunzioni As SAPbouiCOM.ButtonCombo

#End Region

#Region "Dichiarazione Variabili"
    '   Dichiarazione dell'oggetto form come SAPbouiCOM.Form
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Compared against the FormUID of item and data events, so this instance ignores events raised
    ''' by other open forms of the same type.
    ''' </summary>
    Private FormUniqueID As String
    ''' <summary>
    ''' Current settlement entity. It is Nothing before any calculation and after a delete. After a
    ''' failed calculation it holds a LiquidazioneIvaSconosciuta, which ControllaDatiNuovo refuses
    ''' to save.
    ''' </summary>
    Private LiqIva As LiquidazioneIVA
    ''' <summary>
    ''' Basis for the plafond calculation, set by GetDataCalcoloPlafond and passed to
    ''' GetLiquidazioneIva.
    ''' </summary>
    Private DataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond = 0
#End Region

    ''' <summary>
    ''' Construction order matters. The form must exist before it can be frozen. Its UniqueID is
    ''' captured before SetForm attaches handlers, because those handlers filter on it. The form is
    ''' unfrozen once setup is done.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        Try

            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)

            '//Definisce lo stato per la statusBar.
            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

        Catch ex As Exception
            '//Scrive l'eccezione sul log eventi.
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

            ' A COMException whose ErrorCode is -10 is only logged. Every other failure is also
            ' shown to the user together with the form type.
            If Not (TypeOf ex Is COMException AndAlso DirectCast(ex, COMException).ErrorCode = -10) Then
                '//Mostra l'eccezione nella sboapplication.
                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FORM_TYPE, ex.ToString()))
            End If
        End Try

    End Sub

    Private Sub CreateForm()
        Dim fcp As SAPbouiCOM.FormCreationParams

        '//Dichiara la variabile che contiene i parametri di creazione.
        fcp = DirectCast(AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)

        fcp.FormType = FORM_TYPE
        ' The layout comes from the LiquidazioneIVA resource, passed through the font-size
        ' adaptation helper before it is used as the form's XML.
        fcp.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.LiquidazioneIVA)
        ' Each instance gets a freshly generated UID, so several settlement forms can be open at
        ' once and are told apart in the event handlers.
        fcp.UniqueID = AddOn.GenerateFormUID()
        fcp.ObjectType = UDO_ID

        '//Crea la nuova form.
        Form = AddOn.sboApp.Forms.AddEx(fcp)

    End Sub

    ''' <summary>
    ''' Does nothing if construction failed before the form was created.
    ''' </summary>
    Public Sub Show()
        If Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Controls are cached first, because binding, combo filling and the button combo all use the
    ''' cached references. Add mode is set last, so the form opens ready for a new settlement. The
    ''' item and combo handlers react only in add mode.
    ''' </summary>
    Private Sub SetForm()
        Form.EnableMenu("6913", False)
        SetControls()
        SetLabelsTextStyle()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetBrowser()
        LoadCombo()
        LoadButtonComboFunzioni()
        Form.Mode = Global.SAPbouiCOM.BoFormMode.fm_ADD_MODE
        Form.EnableFormatSearch()
    End Sub

    Private Sub SetControls()

        cboAnno = DirectCast(Form.Items.Item(UID_cboAnno).Specific, SAPbouiCOM.ComboBox)
        cboPeriodo = DirectCast(Form.Items.Item(UID_cboPeriodo).Specific, SAPbouiCOM.ComboBox)
        cboTipoData = DirectCast(Form.Items.Item(UID_cboTipoData).Specific, SAPbouiCOM.ComboBox)
        cboDataCalcoloPlafond = DirectCast(Form.Items.Item(UID_cboPlafondDataCalcolo).Specific, SAPbouiCOM.ComboBox)

        bcoFunzioni = DirectCast(Form.Items.Item(UID_bcoFunzioni).Specific, SAPbouiCOM.ButtonCombo)
        ' Only the descriptions of the function entries are shown in the button combo.
        bcoFunzioni.ExpandType = SAPbouiCOM.BoExpandType.et_DescriptionOnly

    End Sub

    Private Sub SetLabelsTextStyle()
        With Form.Items
            .Item(UID_lblPeriodo).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
            .Item(UID_lblValori).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
            .Item(UID_lblInfoPagamento).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
            .Item(UID_lblPlafond).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
            .Item(UID_lblPagine).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
            .Item(UID_lblAvvisi).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
        End With
    End Sub

    ''' <summary>
    ''' Each item is bound to one column of TABLE_NAME. Reading and writing a field goes through
    ''' these bindings, not through the controls.
    ''' </summary>
    Private Sub SetUDSAndBind()

        AddOn.AddUDSAndBind(Form, UID_txtCode, TABLE_NAME, "Code")
        AddOn.AddUDSAndBind(Form, UID_cboAnno, TABLE_NAME, "U_Anno")
        AddOn.AddUDSAndBind(Form, UID_cboPeriodo, TABLE_NAME, "U_Periodo")
        AddOn.AddUDSAndBind(Form, UID_cboTipoData, TABLE_NAME, "U_TipoData")

        AddOn.AddUDSAndBind(Form, UID_txtAnno, TABLE_NAME, "U_Anno")
        AddOn.AddUDSAndBind(Form, UID_txtIvaVenditeDebito, TABLE_NAME, "U_IvaVenditeD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaVenditeCredito, TABLE_NAME, "U_IvaVenditeC")
        AddOn.AddUDSAndBind(Form, UID_txtScissionePagamentiCredito, TABLE_NAME, "U_ScissionePagC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaVenditeDifferitaDebito, TABLE_NAME, "U_IvaVenditeDiffD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaVenditeDifferitaCredito, TABLE_NAME, "U_IvaVenditeDiffC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaCorrispettiviDebito, TABLE_NAME, "U_IvaCorrispettiviD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaCorrispettiviCredito, TABLE_NAME, "U_IvaCorrispettiviC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAcquistiDebito, TABLE_NAME, "U_IvaAcquistiD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAcquistiCredito, TABLE_NAME, "U_IvaAcquistiC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAcquistiDifferitaDebito, TABLE_NAME, "U_IvaAcquistiDiffD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAcquistiDifferitaCredito, TABLE_NAME, "U_IvaAcquistiDiffC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaCeeDebito, TABLE_NAME, "U_IvaAutofattCeeD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaCeeCredito, TABLE_NAME, "U_IvaAutofattCeeC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAutofattureDebito, TABLE_NAME, "U_IvaAutofattD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaAutofattureCredito, TABLE_NAME, "U_IvaAutofattC")
        AddOn.AddUDSAndBind(Form, UID_txtIvaArt74Debito, TABLE_NAME, "U_IvaArt74D")
        AddOn.AddUDSAndBind(Form, UID_txtIvaArt74Credito, TABLE_NAME, "U_IvaArt74C")
        AddOn.AddUDSAndBind(Form, UID_txtIvaReverseChargeDebito, TABLE_NAME, "U_IvaRevChaD")
        AddOn.AddUDSAndBind(Form, UID_txtIvaReverseChargeCredito, TABLE_NAME, "U_IvaRevChaC")
        AddOn.AddUDSAndBind(Form, UID_txtErroreMesePrecedenteDebito, TABLE_NAME, "U_ErroreMesePrecD")
        AddOn.AddUDSAndBind(Form, UID_txtErroreMesePrecedenteCredito, TABLE_NAME, "U_ErroreMesePrecC")
        AddOn.AddUDSAndBind(Form, UID_txtMesePrecedenteCredito, TABLE_NAME, "U_MesePrecC")
        AddOn.AddUDSAndBind(Form, UID_txtNonPagatoMesePrecedenteDebito, TABLE_NAME, "U_NonPagatoMesePrecD")
        AddOn.AddUDSAndBind(Form, UID_txtAnnoPrecedenteCredito, TABLE_NAME, "U_AnnoPrecC")
        AddOn.AddUDSAndBind(Form, UID_txtAccontoVersatoCredito, TABLE_NAME, "U_AccontoVersatoC")
        AddOn.AddUDSAndBind(Form, UID_txtVariazioniDebito, TABLE_NAME, "U_VariazioniD")
        AddOn.AddUDSAndBind(Form, UID_txtVariazioniCredito, TABLE_NAME, "U_VariazioniC")
        AddOn.AddUDSAndBind(Form, UID_txtDescrizioneVariazioni, TABLE_NAME, "U_DescVariazioni")
        AddOn.AddUDSAndBind(Form, UID_txtRimborsoCompensazioneDebito, TABLE_NAME, "U_RimbCompD")
        AddOn.AddUDSAndBind(Form, UID_txtSommaDebito, TABLE_NAME, "U_SommaD")
        AddOn.AddUDSAndBind(Form, UID_txtSommaCredito, TABLE_NAME, "U_SommaC")
        AddOn.AddUDSAndBind(Form, UID_txtPercInteresseTrimestrale, TABLE_NAME, "U_PercInteresseTrim")
        AddOn.AddUDSAndBind(Form, UID_txtImportoInteresseTrimestraleDebito, TABLE_NAME, "U_ImpIntTrim")
        AddOn.AddUDSAndBind(Form, UID_txtTotaleImpostaDebito, TABLE_NAME, "U_TotImpD")
        AddOn.AddUDSAndBind(Form, UID_txtTotaleImpostaCredito, TABLE_NAME, "U_TotImpC")
        AddOn.AddUDSAndBind(Form, UID_txtAvvisi, TABLE_NAME, "U_Avvisi")
        AddOn.AddUDSAndBind(Form, UID_txtImportoPagato, TABLE_NAME, "U_ImportoPagato")
        AddOn.AddUDSAndBind(Form, UID_txtDataPagamento, TABLE_NAME, "U_DataPagamento")
        AddOn.AddUDSAndBind(Form, UID_txtMotivoPagamento, TABLE_NAME, "U_MotivoPagamento")
        AddOn.AddUDSAndBind(Form, UID_txtUfficioImposte, TABLE_NAME, "U_UfficioImposte")
        AddOn.AddUDSAndBind(Form, UID_txtModalitaPagamento, TABLE_NAME, "U_ModalitaPagamento")
        AddOn.AddUDSAndBind(Form, UID_txtPrimaPagina, TABLE_NAME, "U_PaginaInizio")
        AddOn.AddUDSAndBind(Form, UID_txtUltimaPagina, TABLE_NAME, "U_PaginaFine")
        AddOn.AddUDSAndBind(Form, UID_txtPlafondIniziale, TABLE_NAME, "U_PlafondIniziale")
        AddOn.AddUDSAndBind(Form, UID_txtPlafondResiduo, TABLE_NAME, "U_PlafondResiduo")
        AddOn.AddUDSAndBind(Form, UID_txtPlafondValAcq, TABLE_NAME, "U_PlafondValAcq")
        AddOn.AddUDSAndBind(Form, UID_txtPlafondValGrp1, TABLE_NAME, "U_PlafondValGrp1")
        AddOn.AddUDSAndBind(Form, UID_txtPlafondValGrp2, TABLE_NAME, "U_PlafondValGrp2")

        AddOn.AddUDSAndBind(Form, UID_cboPlafondDataCalcolo, TABLE_NAME, "U_DataCalcoloPlafond")

    End Sub

    Private Sub SetEventFilters()

        ' Subscribes to every event type for this form type. RemoveFilters undoes this when the
        ' form unloads.
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, Me.FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()

        AddOn.RemoveEventFilters(Me.FORM_TYPE)
    End Sub

    Private Sub SetBrowser()

        ' Record navigation on this form moves by the Code value.
        Form.DataBrowser.BrowseBy = UID_txtCode
    End Sub

    Private Sub LoadCombo()

        ' Years come from the declaration years the service returns; each year is used as both
        ' value and description.
        For Each anno As Integer In Servizi.ServiziStampeFiscali.GetAnniDichiarazione()
            cboAnno.ValidValues.Add(anno, anno)
        Next

        ' The period list depends on the configured settlement mode in RingParams.
        For Each periodoIva As PeriodoIva In ServiziStampeFiscali.GetPeriodi(mdlMain.RingParams.LiquidazioneIVA.Modalita, EnumModalitaIVA.IVASottorientata)
            cboPeriodo.ValidValues.Add(periodoIva.CodPeriodo, periodoIva.DesPeriodo)
        Next

        For Each tipoDataIva As EnumTipoDataIVA In ServiziStampeFiscali.GetTipiData()
            cboTipoData.ValidValues.Add(tipoDataIva.GetCodice(), tipoDataIva.GetDescrizione())
        Next
        ' When exactly one date type exists, it is preselected, so the user only has to pick a
        ' year and a period before a calculation can start.
        If cboTipoData.ValidValues.Count = 1 Then
            cboTipoData.Select(cboTipoData.ValidValues.Item(0).Value, SAPbouiCOM.BoSearchKey.psk_ByValue)
        End If

        ' The plafond basis is either registration date ("R") or document date ("D").
        cboDataCalcoloPlafond.ValidValues.Add("R", "Data di registrazione")
        cboDataCalcoloPlafond.ValidValues.Add("D", "Data documento")
    End Sub

    Private Sub LoadButtonComboFunzioni()

        With bcoFunzioni.ValidValues
            .Add(UID_bcoFunzioni_CreaFileF24_Value, "Crea file F24")
            .Add(UID_bcoFunzioni_CreaPNGiroconto_Value, "Crea prima nota giroconto IVA")
        End With
    End Sub

#Region "SBOApplication_.... "

    ''' <summary>
    ''' Only after-action events for this form instance are handled. Before-action events and events
    ''' from other forms fall through untouched.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = Me.FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                ' Item presses need no handling here; the button combo has its own WithEvents
                ' handlers below.
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    '// click su control
                    Exit Sub

                ' In add mode, leaving a changed field copies the editable values into LiqIva and
                ' refreshes the totals. RebindTotali does nothing if no calculation has run yet.
                Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                    If Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE AndAlso pVal.ItemChanged Then
                        RebindTotali()
                        Exit Sub
                    End If

                ' A change to any of the four selection combos restarts the calculation, but only
                ' while a new record is being entered.
                Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                    If Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
                        Select Case pVal.ItemUID
                            Case UID_cboAnno, UID_cboPeriodo, UID_cboPlafondDataCalcolo, UID_cboTipoData
                                Manage_ComboPeriodoSelect()
                                Exit Sub
                        End Select
                    End If

                ' This is reached only as an after-action event. It detaches the filters and
                ' handlers so a closed form no longer receives events.
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    '//Rimuove i filtri per questo add-on.
                    RemoveFilters()

                    '//Cancella gli handler agli eventi.
                    RemoveHandlers()

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Reacts only while this form is the selected one.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        If Form.Selected Then
            If pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    ' Menu 519 is intercepted before the standard handling, which is cancelled.
                    ' The saved record is reprinted instead: ristampa True reloads it by Code.
                    Case "519"
                        '//Ignora l'evento con BubbleEvent
                        BubbleEvent = False
                        Manage_Stampa(True)
                End Select

            Else

                Select Case pVal.MenuUID
                    ' After menus 1282 and 1281, every entry field is re-enabled and the functions
                    ' are disabled, because no saved settlement is loaded.
                    Case "1282", "1281"
                        AbilitaCampiNuovoCerca()
                        AbilitaBottoneFunzioni(False)

                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Before an add, the data is validated and the record gets its key. After a load, add, update
    ''' or delete, the entity, the item states and the printing are brought in line with the saved
    ''' record.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = Me.FormUniqueID Then
            Try
                If BusinessObjectInfo.BeforeAction Then
                    Select Case BusinessObjectInfo.EventType
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                            ' The Id assigned by the service is written into Code before the add
                            ' proceeds, so the row is saved under that key.
                            If ControllaDatiNuovo() Then
                                ServiziLiquidazioneIva.AssegnaId(LiqIva)
                                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtCode, LiqIva.Id)
                            Else
                                ' Cancels the add; ControllaDatiNuovo has already told the user
                                ' why.
                                BubbleEvent = False
                            End If

                        ' Deletion is cancelled when the service reports the settlement cannot be
                        ' deleted.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                            If ControllaDatiElimina() = False Then
                                BubbleEvent = False
                            End If

                    End Select
                Else
                    Select Case BusinessObjectInfo.EventType
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                            ' The entity is reloaded from storage by Code. Loaded records then
                            ' have their selection and adjustment fields locked, and the functions
                            ' enabled.
                            CaricaLiquidazione()
                            AbilitaCampiModifica()
                            AbilitaBottoneFunzioni(True)

                        ' The first print after saving uses the in-memory entity, and stores the
                        ' printed page count as its final page.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                            Manage_Stampa(False)

                        ' After an update the record is reprinted from storage; the final page is
                        ' not updated on a reprint.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                            Manage_Stampa(True)

                        ' After a delete, the form is reset for new entry and the cleared entity
                        ' keeps the functions disabled.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                            AbilitaCampiNuovoCerca()
                            LiqIva = Nothing
                            AbilitaBottoneFunzioni(False)

                    End Select
                End If

            Catch ex As Exception
                ' Only a before-action event can be cancelled, so BubbleEvent is cleared only in
                ' that case.
                If BusinessObjectInfo.BeforeAction Then BubbleEvent = False
                AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub

#End Region

#Region "Manage"

    ''' <summary>
    ''' Runs only when year, period and date type are all selected. The calculation then needs a
    ''' plafond basis in the combo. Example: year and period chosen, no earlier calculation and an
    ''' empty plafond combo. GetDataCalcoloPlafond enables the combo and nothing is computed.
    ''' Choosing "R" triggers this method again and the calculation runs.
    ''' </summary>
    Private Sub Manage_ComboPeriodoSelect()
        Try
            If cboAnno.Selected IsNot Nothing AndAlso cboPeriodo.Selected IsNot Nothing AndAlso cboTipoData.Selected IsNot Nothing Then
                GetDataCalcoloPlafond()

                If cboDataCalcoloPlafond.Selected IsNot Nothing Then
                    ' The freeze is released in Finally, including when the calculation throws.
                    Form.Freeze(True)
                    AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    CalcolaNuovaLiquidazione()
                    AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

                    ' Non-empty warnings from the calculation are also shown in their bound field
                    ' by EntityToForm; this message only draws attention to them.
                    If LiqIva.Avvisi <> "" Then
                        AddOn.sboApp.MessageBox("Attenzione sono state riscontrate delle anomalie: verificare gli avvisi.")
                    End If
                End If
            End If

        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try

    End Sub

    ''' <summary>
    ''' The service reports whether a plafond basis is already stored for this period and year. If
    ''' none is stored, the user's choice from the combo is used and the combo stays editable. That
    ''' choice may itself be Sconosciuta if the combo is empty. If a basis is stored, it is forced
    ''' into the combo and locked.
    ''' </summary>
    Private Sub GetDataCalcoloPlafond()

        '//Verifica se il calcolo del plafond è già stato effettuato.
        DataCalcoloPlafond = ServiziLiquidazioneIva.GetDataCalcoloPlafond(cboPeriodo.Selected.Value, cboAnno.Selected.Value)

        If DataCalcoloPlafond = LiquidazioneIVA.EnumDataCalcoloPlafond.Sconosciuta Then
            '//Il calcolo del plafond non è ancora stato effettuato.
            DataCalcoloPlafond = UdsDataCalcoloPlafondToEnum()
            Form.Items.Item(UID_cboPlafondDataCalcolo).Enabled = True

        Else
            '//Il calcolo del plafond è già stato effettuato.
            Form.Items.Item(UID_cboPlafondDataCalcolo).Enabled = False
            ' Writing the stored basis into the combo makes the Selected check in
            ' Manage_ComboPeriodoSelect pass, so the calculation proceeds.
            DataCalcoloPlafondToForm(DataCalcoloPlafond)

        End If
    End Sub

    ''' <summary>
    ''' Replaces LiqIva with a fresh calculation and shows it. On failure, an unknown-result entity
    ''' is shown instead, so no stale values remain. The exception is then rethrown for the caller
    ''' to report.
    ''' </summary>
    Private Sub CalcolaNuovaLiquidazione()

        Try
            '//Calcola la liquidazione IVA.
            LiqIva = ServiziLiquidazioneIva.GetLiquidazioneIva(cboPeriodo.Selected.Value, cboAnno.Selected.Value, DataCalcoloPlafond, EnumTipoDataIVA.Sconosciuto.CodiceToEnum(cboTipoData.Value))
            EntityToForm()

        Catch ex As Exception
            '//Durante il calcolo della liquidazione IVA è avvenuto un errore.
            LiqIva = New LiquidazioneIvaSconosciuta()
            EntityToForm()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes the computed values into the data source. Most user-editable adjustments are not
    ''' overwritten here, so values typed before the calculation survive. The final RebindTotali
    ''' copies them into the new entity.
    ''' </summary>
    Private Sub EntityToForm()

        '//Anno e periodo.
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_cboAnno, LiqIva.Anno.ToString())
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtAnno, LiqIva.Anno.ToString())

        '//Pagine
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPrimaPagina, LiqIva.PaginaIniziale.ToString())
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtUltimaPagina, LiqIva.PaginaFinale.ToString())

        '//Valori.
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaVenditeDebito, AddOn.DecimalToUdsString(LiqIva.IvaVenditeDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaVenditeCredito, AddOn.DecimalToUdsString(LiqIva.IvaVenditeCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtScissionePagamentiCredito, AddOn.DecimalToUdsString(LiqIva.ScissionePagamentiCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaVenditeDifferitaDebito, AddOn.DecimalToUdsString(LiqIva.IvaVenditeDifferitaDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaVenditeDifferitaCredito, AddOn.DecimalToUdsString(LiqIva.IvaVenditeDifferitaCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaCorrispettiviDebito, AddOn.DecimalToUdsString(LiqIva.IvaCorrispettiviDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaCorrispettiviCredito, AddOn.DecimalToUdsString(LiqIva.IvaCorrispettiviCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAcquistiDebito, AddOn.DecimalToUdsString(LiqIva.IvaAcquistiDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAcquistiCredito, AddOn.DecimalToUdsString(LiqIva.IvaAcquistiCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAcquistiDifferitaDebito, AddOn.DecimalToUdsString(LiqIva.IvaAcquistiDifferitaDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAcquistiDifferitaCredito, AddOn.DecimalToUdsString(LiqIva.IvaAcquistiDifferitaCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaCeeDebito, AddOn.DecimalToUdsString(LiqIva.IvaAutofattureCeeDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaCeeCredito, AddOn.DecimalToUdsString(LiqIva.IvaAutofattureCeeCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAutofattureDebito, AddOn.DecimalToUdsString(LiqIva.IvaAutofattureDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaAutofattureCredito, AddOn.DecimalToUdsString(LiqIva.IvaAutofattureCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaArt74Debito, AddOn.DecimalToUdsString(LiqIva.IvaArt74Debito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaArt74Credito, AddOn.DecimalToUdsString(LiqIva.IvaArt74Credito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaReverseChargeDebito, AddOn.DecimalToUdsString(LiqIva.IvaReverseChargeDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtIvaReverseChargeCredito, AddOn.DecimalToUdsString(LiqIva.IvaReverseChargeCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtMesePrecedenteCredito, AddOn.DecimalToUdsString(LiqIva.MesePrecedenteCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtAnnoPrecedenteCredito, AddOn.DecimalToUdsString(LiqIva.AnnoPrecedenteCredito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPercInteresseTrimestrale, AddOn.DecimalToUdsString(LiqIva.PercInteresseTrimestrale))
        ' Warnings are plain text, stored without decimal conversion.
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtAvvisi, LiqIva.Avvisi)

        '//Plafond
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPlafondIniziale, AddOn.DecimalToUdsString(LiqIva.PlafondIniziale))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPlafondResiduo, AddOn.DecimalToUdsString(LiqIva.PlafondResiduo))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPlafondValAcq, AddOn.DecimalToUdsString(LiqIva.PlafondValoreAcquisti))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPlafondValGrp1, AddOn.DecimalToUdsString(LiqIva.PlafondValoreAcquistiGruppoIva1))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtPlafondValGrp2, AddOn.DecimalToUdsString(LiqIva.PlafondValoreAcquistiGruppoIva2))

        ' Must come last, so the totals are computed with the user's adjustments applied to the
        ' freshly calculated entity.
        RebindTotali()

    End Sub

    ''' <summary>
    ''' Only the two previous-month error values are written back from the entity after
    ''' FormToEntity. The other adjustments stay as typed.
    ''' </summary>
    Private Sub RebindValoriModificabili()
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtErroreMesePrecedenteDebito, AddOn.DecimalToUdsString(LiqIva.ErroreMesePrecedenteDebito))
        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtErroreMesePrecedenteCredito, AddOn.DecimalToUdsString(LiqIva.ErroreMesePrecedenteCredito))
    End Sub

    ''' <summary>
    ''' No-op while LiqIva is Nothing. FormToEntity runs first, so the total properties read
    ''' afterwards reflect the entity with the current edits. Example: typing 100 in
    ''' VariazioniDebito and leaving the field stores 100 in LiqIva before SommaDebito and
    ''' TotaleImpostaDebito are read back.
    ''' </summary>
    Private Sub RebindTotali()
        If LiqIva IsNot Nothing Then
            Try
                Form.Freeze(True)

                FormToEntity()
                RebindValoriModificabili()
                '//Totali a stampare nel report.
                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtSommaDebito, AddOn.DecimalToUdsString(LiqIva.SommaDebito))
                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtSommaCredito, AddOn.DecimalToUdsString(LiqIva.SommaCredito))
                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtImportoInteresseTrimestraleDebito, AddOn.DecimalToUdsString(LiqIva.ImportoInteresseTrimestraleDebito))
                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtTotaleImpostaDebito, AddOn.DecimalToUdsString(LiqIva.TotaleImpostaDebito))
                AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_txtTotaleImpostaCredito, AddOn.DecimalToUdsString(LiqIva.TotaleImpostaCredito))

            Catch ex As Exception
                ' Errors propagate unchanged; Finally still releases the freeze.
                Throw
            Finally
                Form.Freeze(False)

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Copies every user-editable field from the data source into LiqIva. Amounts go through
    ''' UdsStringToDecimal; text fields are copied as they are.
    ''' </summary>
    Private Sub FormToEntity()

        '//Valori modificabili.
        LiqIva.ErroreMesePrecedenteDebito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtErroreMesePrecedenteDebito))
        LiqIva.ErroreMesePrecedenteCredito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtErroreMesePrecedenteCredito))
        LiqIva.NonPagatoMesePrecedenteDebito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtNonPagatoMesePrecedenteDebito))
        LiqIva.AccontoVersatoCredito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtAccontoVersatoCredito))
        LiqIva.VariazioniDebito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtVariazioniDebito))
        LiqIva.VariazioniCredito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtVariazioniCredito))
        LiqIva.DescrizioneVariazioni = AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtDescrizioneVariazioni)
        LiqIva.RimborsoCompensazioneDebito = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtRimborsoCompensazioneDebito))
        LiqIva.ImportoPagato = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtImportoPagato))

        Dim dataPagamento As String = AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtDataPagamento)

        ' An empty payment date becomes Nothing instead of being parsed.
        If dataPagamento = "" Then
            LiqIva.DataPagamento = Nothing

        Else
            LiqIva.DataPagamento = AddOn.StringToDate(dataPagamento)

        End If

        LiqIva.MotivoPagamento = AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtMotivoPagamento)
        LiqIva.UfficioImposte = AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtUfficioImposte)
        LiqIva.ModalitaPagamento = AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtModalitaPagamento)

    End Sub


    ''' <summary>
    ''' Errors are reported here and not propagated, so a failed print does not cancel the data
    ''' event that triggered it. A reprint reloads the saved record by Code; a first print uses the
    ''' entity already in memory.
    ''' </summary>
    Private Sub Manage_Stampa(ByVal ristampa As Boolean)

        Try
            Form.Freeze(True)
            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            If ristampa Then
                LiqIva = DAL.LiquidazioneIvaDM.GetByKey(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtCode))
            End If

            Stampa(ristampa)
            AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Applied after a saved record loads: the selection keys and manual adjustments are locked,
    ''' and the plafond basis cannot change. The first page is always locked. The last page is
    ''' editable only when the service says this settlement can be modified.
    ''' </summary>
    Private Sub AbilitaCampiModifica()
        With Form.Items
            .Item(UID_cboAnno).Enabled = False
            .Item(UID_cboPeriodo).Enabled = False
            cboTipoData.Item.Enabled = False
            .Item(UID_txtErroreMesePrecedenteDebito).Enabled = False
            .Item(UID_txtErroreMesePrecedenteCredito).Enabled = False
            .Item(UID_txtNonPagatoMesePrecedenteDebito).Enabled = False
            .Item(UID_txtAccontoVersatoCredito).Enabled = False
            .Item(UID_txtVariazioniDebito).Enabled = False
            .Item(UID_txtVariazioniCredito).Enabled = False
            .Item(UID_txtDescrizioneVariazioni).Enabled = False
            .Item(UID_txtRimborsoCompensazioneDebito).Enabled = False
            .Item(UID_txtPrimaPagina).Enabled = False
            '//UltimaPagina è comunque modificabile per correggere manualmente il numero di pagine nel caso non esca corretto.
            .Item(UID_txtUltimaPagina).Enabled = ServiziLiquidazioneIva.IsEliminabileModificabile(LiqIva)
            .Item(UID_cboPlafondDataCalcolo).Enabled = False
        End With
    End Sub

    ''' <summary>
    ''' Restores entry mode for a new record or a search. Both page fields stay locked, because
    ''' their values come from the calculation and from printing.
    ''' </summary>
    Private Sub AbilitaCampiNuovoCerca()
        With Form.Items
            .Item(UID_cboAnno).Enabled = True
            .Item(UID_cboPeriodo).Enabled = True
            cboTipoData.Item.Enabled = True
            .Item(UID_txtErroreMesePrecedenteDebito).Enabled = True
            .Item(UID_txtErroreMesePrecedenteCredito).Enabled = True
            .Item(UID_txtNonPagatoMesePrecedenteDebito).Enabled = True
            .Item(UID_txtAccontoVersatoCredito).Enabled = True
            .Item(UID_txtVariazioniDebito).Enabled = True
            .Item(UID_txtVariazioniCredito).Enabled = True
            .Item(UID_txtDescrizioneVariazioni).Enabled = True
            .Item(UID_txtRimborsoCompensazioneDebito).Enabled = True
            .Item(UID_txtPrimaPagina).Enabled = False
            .Item(UID_txtUltimaPagina).Enabled = False
            .Item(UID_cboPlafondDataCalcolo).Enabled = True

        End With
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which is shown in a message box. A
    ''' missing or failed calculation blocks saving, and the service's Valida has the final word,
    ''' returning its reason through messaggio.
    ''' </summary>
    Private Function ControllaDatiNuovo() As Boolean

        If cboAnno.Selected Is Nothing Then
            AddOn.sboApp.MessageBox("Selezionare l'anno.")
            Return False
        End If

        If cboPeriodo.Selected Is Nothing Then
            AddOn.sboApp.MessageBox("Selezionare il periodo.")
            Return False
        End If

        If cboTipoData.Selected Is Nothing Then
            AddOn.sboApp.MessageBox("Selezionare il tipo di data.")
            Return False
        End If

        If LiqIva Is Nothing OrElse TypeOf LiqIva Is LiquidazioneIvaSconosciuta Then
            AddOn.sboApp.MessageBox("Il calcolo della liquidazione non è stato effettuato o non è andato a buon fine.")
            Return False
        End If

        Dim messaggio As String = ""
        If ServiziLiquidazioneIva.Valida(LiqIva, True, messaggio) = False Then
            AddOn.sboApp.MessageBox(messaggio)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The service decides whether deletion is allowed; the message states the case of a settlement
    ''' that is not the latest.
    ''' </summary>
    Private Function ControllaDatiElimina() As Boolean
        If ServiziLiquidazioneIva.IsEliminabileModificabile(LiqIva) = False Then
            AddOn.sboApp.MessageBox("Eliminazione impossibile: la liquidazione IVA in questione non è l'ultima.")
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Reads the key from the bound Code field, so Code must already hold the loaded record's
    ''' value.
    ''' </summary>
    Private Sub CaricaLiquidazione()
        '//Carica la liquidazione dal DA.
        LiqIva = LiquidazioneIvaDM.GetByKey(AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_txtCode))
    End Sub

    Private Sub Stampa(ByVal ristampa As Boolean)
        ' Year and period come from the combos, so they must still be selected when printing.
        Dim anno As Integer = cboAnno.Selected.Value
        Dim periodoIva As PeriodoIva = ServiziStampeFiscali.GetPeriodo(cboPeriodo.Selected.Value)

        Try
            Dim report As ReportDocument = Servizi.ServiziLiquidazioneIva.GetReport(LiqIva, anno, periodoIva)

            '//Stampa la liquidazione.
            StampaLiquidazione(report, ristampa, "Liquidazione IVA")
        Catch ex As Exception
            ' Any report or preview error is rethrown with the full original text, and
            ' Manage_Stampa shows it.
            Throw New ApplicationException("Errore durante la stampa: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shows the report in the preview, as PDF when RingParams requests it, then reads the
    ''' preview's total page count. Only a first print saves that count as the final page; reprints
    ''' leave it unchanged.
    ''' </summary>
    Private Sub StampaLiquidazione(ByVal rpt As ReportDocument, ByVal ristampa As Boolean, ByVal titolo As String)
        UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo, mdlMain.RingParams.StampeFiscali.AnteprimaDiStampaInPDF)
        Dim numeroPagine As Integer = UI.ServiziAnteprimaStampa.TotalPages

        If ristampa = False Then
            Servizi.ServiziLiquidazioneIva.AggiornaPaginaFinale(LiqIva, numeroPagine)
        End If
    End Sub

    ''' <summary>
    ''' Any enum value other than the two listed leaves an empty string, which clears the combo.
    ''' </summary>
    Private Sub DataCalcoloPlafondToForm(ByVal dataCalcPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond)
        Dim udsDataCalcoloPlafond As String = ""

        Select Case dataCalcPlafond
            Case LiquidazioneIVA.EnumDataCalcoloPlafond.DataRegistrazione
                udsDataCalcoloPlafond = "R"

            Case LiquidazioneIVA.EnumDataCalcoloPlafond.DataDocumento
                udsDataCalcoloPlafond = "D"

        End Select

        AddOn.SetUdsDbValue(Form, TABLE_NAME, UID_cboPlafondDataCalcolo, udsDataCalcoloPlafond)
    End Sub

    ''' <summary>
    ''' Inverse of DataCalcoloPlafondToForm: "R" and "D" map to their enum values, and any other
    ''' content, including an empty combo, maps to Sconosciuta.
    ''' </summary>
    Private Function UdsDataCalcoloPlafondToEnum() As LiquidazioneIVA.EnumDataCalcoloPlafond
        Dim dataCalcPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond

        Select Case AddOn.GetUdsDbValue(Form, TABLE_NAME, UID_cboPlafondDataCalcolo)
            Case "R"
                dataCalcPlafond = LiquidazioneIVA.EnumDataCalcoloPlafond.DataRegistrazione

            Case "D"
                dataCalcPlafond = LiquidazioneIVA.EnumDataCalcoloPlafond.DataDocumento

            Case Else
                dataCalcPlafond = LiquidazioneIVA.EnumDataCalcoloPlafond.Sconosciuta

        End Select

        Return dataCalcPlafond
    End Function

#End Region

#Region "ButtonCombo Funzioni"
    ''' <summary>
    ''' Selecting an entry and pressing the button both run the same dispatch.
    ''' </summary>
    Private Sub bcoFunzioni_ComboSelectAfter(ByVal sboObject As Object, ByVal pVal As SAPbouiCOM.SBOItemEventArg) Handles bcoFunzioni.ComboSelectAfter

        Manage_Funzioni_Click()

    End Sub

    Private Sub bcoFunzioni_PressedAfter(ByVal sboObject As Object, ByVal pVal As SAPbouiCOM.SBOItemEventArg) Handles bcoFunzioni.PressedAfter

        Manage_Funzioni_Click()

    End Sub

    ''' <summary>
    ''' Nothing runs if no function is selected. Finally sets OK mode whether or not an action ran
    ''' or threw.
    ''' </summary>
    Private Sub Manage_Funzioni_Click()
        Try
            If bcoFunzioni.Selected Is Nothing Then
                Exit Sub
            End If

            Select Case bcoFunzioni.Selected.Value
                Case UID_bcoFunzioni_CreaFileF24_Value
                    Manage_CreaFileF24_Click()

                Case UID_bcoFunzioni_CreaPNGiroconto_Value
                    ManageManage_CreaPNGiroconto_Click()

            End Select

        Finally
            Form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE

        End Try
    End Sub

    Private Sub Manage_CreaFileF24_Click()
        ' The F24 file is allowed only when the settlement ends with tax due. Example:
        ' TotaleImpostaDebito of 0 shows the error and stops.
        If LiqIva.TotaleImpostaDebito <= 0 Then
            AddOn.StatusBarMsg("La creazione dell'F24 telematico è consentita solo se si è a debito di IVA.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Exit Sub
        End If

        ' Opens the F24 form on the current entity.
        Dim f As New frmLiquidazioneIvaCreaFileF24(LiqIva)
        f.Show()
    End Sub

    Private Sub ManageManage_CreaPNGiroconto_Click()
        ' Button 1 is "Si"; any other answer cancels before anything is generated.
        If AddOn.sboApp.MessageBox("Si conferma la creazione della prima nota provvisoria di giroconto IVA ?", 1, "Si", "No") <> 1 Then
            Exit Sub
        End If

        Form.Freeze(True)
        Try
            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Dim anno As Integer = cboAnno.Selected.Value
            Dim periodo As PeriodoIva = ServiziStampeFiscali.GetPeriodo(cboPeriodo.Selected.Value)

            ' Generates the provisional journal entry from the current entity, using the year and
            ' period still selected in the combos.
            ServiziLiquidazioneIva.PrimaNotaGiroconto.GeneraPrimaNotaProvvisoria(LiqIva, anno, periodo)

            AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

            If AddOn.sboApp.MessageBox("Si desidera aprire la finestra delle registrazioni provvisorie di prima nota ?", 1, "Si", "No") = 1 Then

                ' Menu 1541 is opened only if the user answers "Si" to the follow-up question.
                AddOn.sboApp.ActivateMenuItem("1541")

            End If

        Catch ex As Servizi.ValidationException
            ' Validation failures appear only in the status bar and are not logged. Exit Sub still
            ' passes through Finally, so the freeze is released.
            AddOn.StatusBarMsg(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Exit Sub
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Called with True after a load, and with False on new entry, search and delete.
    ''' </summary>
    Private Sub AbilitaBottoneFunzioni(ByVal abilita As Boolean)
        Form.Items.Item(UID_bcoFunzioni).Enabled = abilita

    End Sub

#End Region

#Region "Close form"
    ''' <summary>
    ''' Closing the form leads to the unload event, where filters and handlers are removed.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class
