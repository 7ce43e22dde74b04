' Runs a form that lists the open installments of purchase or sales documents and lets the user
' choose installments and amounts. From that choice it posts outgoing payments, groups
' installments into payment batches (distinte), or passes them to the SEPA file form. The
' constructor builds the form, and SetForm wires the controls, user data sources, combos and
' handlers. The load button runs SetData, which fills _ListaRate and then the grid from it. After
' that the grid DataTable holds the editable state (check mark, amount, batch id), and
' GetDtoByRowIndex copies those cells back onto the matching _ListaRate item through the IdDto
' column before any save or batch command.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.BO.DistintaPagamentoMassivo
Imports VELLANIA.Common.XmlStructure
Imports SAPbobsCOM
Imports VELLANIA.Ring.Entities
Imports SAPbouiCOM

Partial Public Class frmPagamentiMassiviUscita

    ''' <summary>
    ''' FORM_TYPE is used to create the form and also as the key for adding and removing the event
    ''' filters, so it must stay the same for the life of the form.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_PAGAMENTI_MASSIVI_USCITA

    ''' <summary>
    ''' Item UIDs of the controls in the form XML resource. Each one must match an item there, or
    ''' the lookups in SetControls fail when the form is built.
    ''' </summary>
    Private Const UID_txtDataScadenzaDa = "txtDatScDa"
    Private Const UID_txtDataScadenzaA = "txtDatScA"
    Private Const UID_txtCodBp = "txtCodBp"
    Private Const UID_txtRagSoc = "txtRagSoc"
    Private Const UID_grdPagamenti = "grdPagamen"
    Private Const UID_cboPagamento = "cboPagamen"
    Private Const UID_txtNumeroRate = "txtNumRate"
    Private Const UID_txtImportoRate = "txtImpRate"
    Private Const UID_txtImportoRateSelezionate = "txtImpRaSe"
    Private Const UID_txtDataBonifico = "txtDataBon"
    Private Const UID_txtRiferimeti = "txtRiferim"
    Private Const UID_cboSerie = "cboSerie"
    Private Const UID_cboConto = "cboConto"
    Private Const UID_txtDistinta = "txtDistint"
    ''' <summary>
    ''' These item UIDs are plain numbers, taken as they stand from the form XML.
    ''' </summary>
    Private Const UID_lblFiliale = "41"
    Private Const UID_cboFiliale = "42"
    Private Const UID_optOrdScadenzaRata = "39"
    Private Const UID_optOrdRagioneSociale = "40"
    Private Const UID_optTipoPagFornitore = "48"
    Private Const UID_optTipoPagCliente = "49"
    Private Const UID_cmdCaricaDocumenti = "cmdCarDoc"
    Private Const UID_cmdRegistraPagamento = "cmdRegPaga"
    Private Const UID_cmdCreaFileSEPA = "43"
    Private Const UID_cmdSelezionaTutto = "cmdSelTutt"
    Private Const UID_cmdDeselezionaTutto = "cmdDeselTu"
    Private Const UID_cmdRicercaDistinta = "44"

    ''' <summary>
    ''' Column UIDs of the grid DataTable. CaricaGriglia writes its cells under these same names, so
    ''' renaming one here means renaming the matching column in the form XML. UID_ColCardCode and
    ''' UID_ColCardName are also used as field aliases by the business partner choose-from-list.
    ''' </summary>
    Private Const UID_ColRowsHeader = "RowsHeader"
    Private Const UID_ColSel = "Sel"
    Private Const UID_ColNumRif = "NumRif"
    Private Const UID_ColDataDoc = "DataDoc"
    Private Const UID_ColTotDoc = "TotFat"
    Private Const UID_ColResDoc = "ResFat"
    Private Const UID_ColTotPag = "TotPag"
    Private Const UID_ColCardCode = "CardCode"
    Private Const UID_ColCardName = "CardName"
    Private Const UID_ColDocEntry = "DocEntry"
    Private Const UID_ColNumRata = "NumRata"
    Private Const UID_ColImportoRata = "ImpRata"
    Private Const UID_ColResiduoRata = "ResRata"
    Private Const UID_ColRataStringa = "RataStr"
    Private Const UID_ColScadenzaRata = "ScadRata"
    Private Const UID_ColMetodoPagamento = "ModPag"
    Private Const UID_ColPagamentoBloccato = "PagBlo"
    Private Const UID_ColMotivoBloccoPagamento = "MoPagBlo"
    Private Const UID_ColDivisa = "Divisa"
    Private Const UID_ColDistinta = "Distinta"
    Private Const UID_ColIdRataDistinta = "IdRataD"
    Private Const UID_ColFiliale = "IdFili"
    Private Const UID_ColRitenutaAcconto = "RitAcc"
    Private Const UID_ColCodiceProgetto = "PrjCode"
    Private Const UID_ColCodiceRegolaDistribuzione1 = "OcrCode1"
    Private Const UID_ColCodiceRegolaDistribuzione2 = "OcrCode2"
    Private Const UID_ColCodiceRegolaDistribuzione3 = "OcrCode3"
    Private Const UID_ColCodiceRegolaDistribuzione4 = "OcrCode4"
    Private Const UID_ColCodiceRegolaDistribuzione5 = "OcrCode5"
    Private Const UID_ColIdDto = "IdDto"
    Private Const UID_ColTipoDoc = "TipoDoc"
    Private Const UID_ColNumeroDoc = "NumeroDoc"
    Private Const UID_ColOsservazioni = "Comments"
    Private Const UID_ColIbanBpPresente = "IbanBpPres"
    Private Const UID_ColCIG = "CIG"
    Private Const UID_ColCUP = "CUP"
    Private Const UID_chkIncludiPagamentiBloccati = "chkPagBlo"
    Private Const UID_chkIncludiDivisaEstera = "chkDivEst"
    Private Const UID_chkCreaUnPagamentoPerOgniRata = "47"
    Private Const UID_cboGruppoBP = "51"

    ''' <summary>
    ''' Value of the separator entry that CaricaContiBanche puts before the cash accounts in
    ''' cboConto. ControllaDati refuses it as an account choice.
    ''' </summary>
    Private Const CONTO_BANCA_SEP = "--------"

    ''' <summary>
    ''' Typed references to the form's controls. SetControls fills them once, and every handler uses
    ''' them afterwards.
    ''' </summary>
    Private txtDataScadenzaDa As EditText
    Private txtDataScadenzaA As EditText
    Private txtCodBP As EditText
    Private txtRagSoc As EditText
    Private cboPagamento As SAPbouiCOM.ComboBox
    Private grdPagamenti As Grid
    Private txtNumeroRate As EditText
    Private txtImportoRate As EditText
    Private txtImportoRateSelezionate As EditText
    Private txtDataBonifico As EditText
    Private txtRiferimento As EditText
    Private cboSerie As SAPbouiCOM.ComboBox
    Private cboConto As SAPbouiCOM.ComboBox
    Private txtDistinta As EditText
    Private lblFiliale As StaticText
    Private cboFiliale As SAPbouiCOM.ComboBox
    Private optOrdScadenzaRata As OptionBtn
    Private optOrdRagioneSociale As OptionBtn
    Private ColFiliale As ComboBoxColumn
    Private ColDocEntry As EditTextColumn
    Private chkIncludiPagamentiBloccati As SAPbouiCOM.CheckBox
    Private chkIncludiDivisaEstera As SAPbouiCOM.CheckBox
    Private optTipoPagFornitore As OptionBtn
    Private optTipoPagCliente As OptionBtn
    Private chkCreaUnPagamentoPerOgniRata As SAPbouiCOM.CheckBox
    Private cmdRegistraPagamento As SAPbouiCOM.Button
    Private cboGruppoBP As SAPbouiCOM.ComboBox

    ''' <summary>
    ''' Form stays Nothing if creation failed, which Show checks. The event handlers compare against
    ''' FormUniqueID so that events of other forms, including other open copies of this form type,
    ''' are ignored.
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Creates and prepares the form while it is frozen, so the many control changes made in
    ''' SetForm are painted once.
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
            ' A COMException with ErrorCode -10 is only logged; any other failure is also shown to
            ' the user with the form type and the full exception text.
            If TypeOf ex IsNot System.Runtime.InteropServices.COMException OrElse DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString}")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the form from the embedded XML resource after EnableAdaptFontSizeInFormXmlData has
    ''' adjusted it. Each instance gets a freshly generated unique id, which becomes FormUniqueID.
    ''' </summary>
    Private Sub CreateForm()
        Dim oCreationParams As SAPbouiCOM.FormCreationParams
        oCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oCreationParams.FormType = FORM_TYPE
        oCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.PagamentiMassiviUscita)
        oCreationParams.UniqueID = AddOn.GenerateFormUID()

        Form = sboApp.Forms.AddEx(oCreationParams)
    End Sub

    ''' <summary>
    ''' Does nothing when the constructor failed before the form existed; otherwise centres the form
    ''' and makes it visible.
    ''' </summary>
    Public Sub Show()
        If Form Is Nothing Then Return
        UiUtils.CentraForm(Form)
        Form.Visible = True
    End Sub

    ''' <summary>
    ''' The order matters here. SetControls fills the control fields that everything else uses, and
    ''' SetUDSAndBind creates the data sources that the combos and CaricaParametri write to. The
    ''' payment-method and BP-group combos depend on which option button is selected. If neither is
    ''' selected yet, they are only cleared here and are filled when the option button handler
    ''' reloads them.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        CaricaComboMetodiPagamento()
        CaricaComboSerie(Date.Today)
        CaricaContiBanche()
        CaricaComboFiliali()
        CaricaComboGruppoBP()

        ' Runs after the combos are filled because it writes the stored "one payment per
        ' installment" choice into that checkbox's data source.
        CaricaParametri()

        Form.EnableMenu("1282", False) 'Cancella documento
        Form.EnableMenu("1281", False) 'Ricerca documento
        Form.Settings.Enabled = False 'Abilita menu layout griglia 

        'gestisce la visibilità dei campi relativi al filtro per filiale
        If Servizi.Context.B1Params.FilialiMultipleAttive = False Then
            lblFiliale.Item.Visible = False
            cboFiliale.Item.Visible = False
        End If

        ' Passing True still leaves the button disabled when the logged user lacks full
        ' authorization; see AbilitaBottoneRegistraPagamento.
        AbilitaBottoneRegistraPagamento(True)

        ' A width of 0 hides the grid's row-header column.
        grdPagamenti.RowHeaders.Width = 0

        ' Default choices are sorting by installment due date and paying suppliers. SetGrid runs
        ' after them because SetColumnsInBaseAFiltri reads the supplier option to decide whether
        ' the withholding column is shown.
        optOrdScadenzaRata.Selected = True
        optTipoPagFornitore.Selected = True
        SetGrid()
    End Sub

    ''' <summary>
    ''' Attaches the form's "CFL_BP" choose-from-list to the BP code field, with the CardCode alias
    ''' so that the list returns codes. SetCflBPConditions restricts the list to suppliers or
    ''' customers.
    ''' </summary>
    Private Sub SetPickers()
        txtCodBP.ChooseFromListUID = "CFL_BP"
        txtCodBP.ChooseFromListAlias = UID_ColCardCode
    End Sub

    ''' <summary>
    ''' Specific returns the typed control behind each item, and the grid columns are taken from the
    ''' grid once it is found. ColDocEntry starts with LinkedObjectType "18". The link-pressed
    ''' handler replaces that type with the row's own document type before each link opens.
    ''' </summary>
    Private Sub SetControls()
        txtDataScadenzaDa = Form.Items.Item(UID_txtDataScadenzaDa).Specific
        txtDataScadenzaA = Form.Items.Item(UID_txtDataScadenzaA).Specific
        cboPagamento = Form.Items.Item(UID_cboPagamento).Specific
        txtCodBP = Form.Items.Item(UID_txtCodBp).Specific
        txtRagSoc = Form.Items.Item(UID_txtRagSoc).Specific
        grdPagamenti = Form.Items.Item(UID_grdPagamenti).Specific
        txtNumeroRate = Form.Items.Item(UID_txtNumeroRate).Specific
        txtImportoRate = Form.Items.Item(UID_txtImportoRate).Specific
        txtImportoRateSelezionate = Form.Items.Item(UID_txtImportoRateSelezionate).Specific
        txtDataBonifico = Form.Items.Item(UID_txtDataBonifico).Specific
        txtRiferimento = Form.Items.Item(UID_txtRiferimeti).Specific
        cboSerie = Form.Items.Item(UID_cboSerie).Specific
        cboConto = Form.Items.Item(UID_cboConto).Specific
        txtDistinta = Form.Items.Item(UID_txtDistinta).Specific
        lblFiliale = Form.Items.Item(UID_lblFiliale).Specific
        cboFiliale = Form.Items.Item(UID_cboFiliale).Specific
        optOrdScadenzaRata = Form.Items.Item(UID_optOrdScadenzaRata).Specific
        optOrdRagioneSociale = Form.Items.Item(UID_optOrdRagioneSociale).Specific
        ColFiliale = grdPagamenti.Columns.Item(UID_ColFiliale)
        chkIncludiPagamentiBloccati = Form.Items.Item(UID_chkIncludiPagamentiBloccati).Specific
        chkIncludiDivisaEstera = Form.Items.Item(UID_chkIncludiDivisaEstera).Specific
        chkCreaUnPagamentoPerOgniRata = Form.Items.Item(UID_chkCreaUnPagamentoPerOgniRata).Specific
        optTipoPagFornitore = Form.Items.Item(UID_optTipoPagFornitore).Specific
        optTipoPagCliente = Form.Items.Item(UID_optTipoPagCliente).Specific
        cmdRegistraPagamento = Form.Items.Item(UID_cmdRegistraPagamento).Specific
        cboGruppoBP = Form.Items.Item(UID_cboGruppoBP).Specific

        ColDocEntry = grdPagamenti.Columns.Item(UID_ColDocEntry)
        ColDocEntry.LinkedObjectType = "18"

        ' Grouping makes each pair of option buttons mutually exclusive. Because each pair is also
        ' bound to one shared data source in SetUDSAndBind, the pair reads as a single stored
        ' value.
        optOrdRagioneSociale.GroupWith(UID_optOrdScadenzaRata)
        optTipoPagCliente.GroupWith(UID_optTipoPagFornitore)
    End Sub

    ''' <summary>
    ''' Every filter and input control gets its own user data source, so values can be read and
    ''' written through AddOn.GetUdsValue and SetUdsValue without touching the controls. The lengths
    ''' cap what can be stored; the batch id field, for example, holds 8 characters, matching the
    ''' zero padding applied in AggiungiRateDistinta.
    ''' </summary>
    Private Sub SetUDSAndBind()
        AddOn.AddUDSAndBind(Form, UID_txtDataScadenzaDa, "UDS_1", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_txtDataScadenzaA, "UDS_2", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_cboPagamento, "UDS_3", BoDataType.dt_SHORT_TEXT, 15)
        AddOn.AddUDSAndBind(Form, UID_txtCodBp, "UDS_4", BoDataType.dt_SHORT_TEXT, 15)
        AddOn.AddUDSAndBind(Form, UID_txtRagSoc, "UDS_6", BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(Form, UID_txtNumeroRate, "UDS_7", BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(Form, UID_txtImportoRate, "UDS_8", BoDataType.dt_SUM)
        AddOn.AddUDSAndBind(Form, UID_txtImportoRateSelezionate, "UDS_9", BoDataType.dt_SUM)
        AddOn.AddUDSAndBind(Form, UID_txtDataBonifico, "UDS_10", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_txtRiferimeti, "UDS_11", BoDataType.dt_SHORT_TEXT, 27)
        AddOn.AddUDSAndBind(Form, UID_cboSerie, "UDS_13", BoDataType.dt_SHORT_TEXT, 10)
        AddOn.AddUDSAndBind(Form, UID_cboConto, "UDS_14", BoDataType.dt_SHORT_TEXT, 15)
        AddOn.AddUDSAndBind(Form, UID_txtDistinta, "UDS_15", BoDataType.dt_SHORT_TEXT, 8)
        AddOn.AddUDSAndBind(Form, UID_optOrdScadenzaRata, "UDS_16", BoDataType.dt_SHORT_TEXT, 1)
        ' The second button of the pair is bound to UDS_16, the same source as the first. UDS_21
        ' below is shared the same way by the supplier and customer buttons.
        optOrdRagioneSociale.DataBind.SetBound(True, "", "UDS_16")
        AddOn.AddUDSAndBind(Form, UID_cboFiliale, "UDS_17", BoDataType.dt_SHORT_TEXT, 10)
        AddOn.AddUDSAndBind(Form, UID_chkIncludiPagamentiBloccati, "UDS_18", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_chkIncludiDivisaEstera, "UDS_19", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_chkCreaUnPagamentoPerOgniRata, "UDS_20", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_optTipoPagFornitore, "UDS_21", BoDataType.dt_SHORT_TEXT, 1)
        optTipoPagCliente.DataBind.SetBound(True, "", "UDS_21")
        AddOn.AddUDSAndBind(Form, UID_cboGruppoBP, "UDS_22", BoDataType.dt_SHORT_TEXT, 5)
    End Sub

    ''' <summary>
    ''' Subscribes to every event type for FORM_TYPE; RemoveFilters undoes this when the form
    ''' unloads.
    ''' </summary>
    Private Sub SetEventFilters()
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Restricts the BP choose-from-list to suppliers ("S") or customers ("C") according to the
    ''' payment side. The first call adds a single CardType equality condition. Later calls reuse
    ''' condition 0 and only change its value, so the condition list never grows. If neither option
    ''' is selected, CondVal keeps its previous value.
    ''' </summary>
    Private Sub SetCflBPConditions()
        Dim oCfl As SAPbouiCOM.ChooseFromList = Form.ChooseFromLists.Item(txtCodBP.ChooseFromListUID)
        Dim oCons As SAPbouiCOM.Conditions = oCfl.GetConditions()
        Dim oCon As SAPbouiCOM.Condition

        If oCons.Count = 0 Then
            oCon = oCons.Add()
            oCon.Alias = "CardType"
            oCon.Operation = BoConditionOperation.co_EQUAL
        Else
            oCon = oCons.Item(0)
        End If

        If optTipoPagFornitore.Selected Then
            oCon.CondVal = "S"
        End If

        If optTipoPagCliente.Selected Then
            oCon.CondVal = "C"
        End If

        oCfl.SetConditions(oCons)
    End Sub

    ''' <summary>
    ''' Reloads the stored parameters, then mirrors the "one payment per installment" setting into
    ''' the checkbox data source as "Y" or "N".
    ''' </summary>
    Private Sub CaricaParametri()
        ServiziParametri.Carica()
        AddOn.SetUdsValue(Form, chkCreaUnPagamentoPerOgniRata.Item.UniqueID, If(RingParams.PagamentiMassiviUscita.CreaUnPagamentoPerOgniRata, "Y", "N"))
    End Sub

    Private Sub SalvaParametri()
    End Sub

    ''' <summary>
    ''' Reloads the installments for the current filters. Each call first returns the SEPA button,
    ''' the account combo and the grid to their open state. If a batch id is entered, the batch can
    ''' then override that state: a locked batch disables SEPA, a closed batch makes the grid
    ''' read-only, and a batch with a bank account fixes the account. ValidationException is
    ''' rethrown without logging; other errors are logged and rethrown for
    ''' Manage_cmdCaricaDocumenti_Click to report.
    ''' </summary>
    Private Sub SetData()
        Form.Freeze(True)

        Try
            Dim dataPagamentoDa As Date?
            Dim dataPagamentoA As Date?

            ' Moves focus to the first filter field.
            txtDataScadenzaDa.Active = True

            AbilitaBottoneCreaFileSEPA(True)
            cboConto.Item.Enabled = True
            SetModalitaDistintaChiusa(False)

            ' An empty date filter stays Nothing, so that side of the due-date range is passed to
            ' the query unbounded.
            If AddOn.GetUdsValue(Form, UID_txtDataScadenzaDa) <> "" Then
                dataPagamentoDa = AddOn.StringToDate(txtDataScadenzaDa.String)
            End If

            If AddOn.GetUdsValue(Form, UID_txtDataScadenzaA) <> "" Then
                dataPagamentoA = AddOn.StringToDate(txtDataScadenzaA.String)
            End If

            Dim idDistinta As String = AddOn.GetUdsValue(Form, UID_txtDistinta)

            Dim idFiliale As Integer?
            If AddOn.GetUdsValue(Form, UID_cboFiliale) <> "" Then
                idFiliale = CInt(AddOn.GetUdsValue(Form, UID_cboFiliale))
            End If

            'carica la distinta se inserita
            Dim Distinta As BO.DistintaPagamentoMassivo = Nothing
            ' Distinta stays Nothing when no batch id is typed, and it is passed as Nothing to the
            ' queries below.
            If Not String.IsNullOrWhiteSpace(idDistinta) Then

                Distinta = ServiziDistintaPagamentoMassivo.GetByKey(idDistinta)

                If Distinta.Bloccata Then
                    AbilitaBottoneCreaFileSEPA(False)
                End If

                If Distinta.Chiusa Then
                    SetModalitaDistintaChiusa(True)
                End If

                'distinta non vuota: carica il conto di default e disabilita la modifica
                If String.IsNullOrWhiteSpace(Distinta.CodiceContoCoGeBancaInterna) Then
                    AddOn.SetUdsValue(Form, UID_cboConto, "")
                Else
                    AddOn.SetUdsValue(Form, UID_cboConto, Distinta.CodiceContoCoGeBancaInterna)
                    cboConto.Item.Enabled = False
                End If

                'carica la richiesta di esecuzione del pagamento
                If Distinta.DataRichiestaEsecuzionePagamento.HasValue Then
                    txtDataBonifico.String = AddOn.DateToString(Distinta.DataRichiestaEsecuzionePagamento.Value)
                Else
                    txtDataBonifico.String = ""
                End If

                ' The batch's BP type switches the option buttons, so the Select Case below
                ' queries the batch's own side (sales or purchase documents) whatever the user had
                ' chosen.
                If Distinta.TipoBusinessPartner = VELLANIA.Ring.BO.DistintaPagamentoMassivo.EnTipoBusinessPartner.Cliente Then
                    optTipoPagCliente.Selected = True
                Else
                    optTipoPagFornitore.Selected = True
                End If

            End If

            ' An empty BP group filter stays Nothing; otherwise the combo value is converted to an
            ' integer code.
            Dim idGruppoBP As Integer?

            If Not String.IsNullOrWhiteSpace(AddOn.GetUdsValue(Form, UID_cboGruppoBP)) Then
                idGruppoBP = CInt(AddOn.GetUdsValue(Form, UID_cboGruppoBP))
            End If

            ' Select Case True runs the first branch whose condition is True. With neither option
            ' selected, no query runs and _ListaRate keeps its previous contents.
            Select Case True
                Case optTipoPagFornitore.Selected
                    _ListaRate = ServiziPagamentoMassivoUscita.GetFattureAcquisto(dataPagamentoDa, dataPagamentoA, AddOn.GetUdsValue(Form, UID_cboPagamento), AddOn.GetUdsValue(Form, UID_txtCodBp), Distinta, optOrdRagioneSociale.Selected, idFiliale, chkIncludiPagamentiBloccati.Checked, chkIncludiDivisaEstera.Checked, idGruppoBP)
                Case optTipoPagCliente.Selected
                    _ListaRate = ServiziPagamentoMassivoUscita.GetDocumentiVendita(dataPagamentoDa, dataPagamentoA, AddOn.GetUdsValue(Form, UID_cboPagamento), AddOn.GetUdsValue(Form, UID_txtCodBp), Distinta, optOrdRagioneSociale.Selected, idFiliale, chkIncludiPagamentiBloccati.Checked, chkIncludiDivisaEstera.Checked, idGruppoBP)
            End Select

            CaricaGriglia(_ListaRate)

            CalcolaMostraTotali(_ListaRate)

            ' For a batch that is still open, the set of open installments may differ from the
            ' batch contents. For example, a batch of 5 rates with 4 rows returned shows "5" and
            ' "4" in the warning. The form is unfrozen before the message box so that it is drawn
            ' behind it; the Finally then unfreezes again.
            If Distinta IsNot Nothing AndAlso Not Distinta.Chiusa Then
                'la distinta non è chiusa quindi potrebbero variare le rate
                'mostra messaggio in caso di numero rate diversi da prima
                If Distinta.Rate.Count <> _ListaRate.Count Then
                    Form.Freeze(False)
                    sboApp.MessageBox($"Attenzione: la distinta è composta da {Distinta.Rate.Count} rate, ma le rate attualmente aperte sono {_ListaRate.Count}.")
                End If
            End If

        Catch exVal As ValidationException
            Throw
        Catch ex As Exception
            ServiziLog.LogException(ex)
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Called with False for locked or closed batches and after a SEPA file is generated, and with
    ''' True after an unlock and at the start of each reload.
    ''' </summary>
    Private Sub AbilitaBottoneCreaFileSEPA(abilita As Boolean)
        Form.Items.Item(UID_cmdCreaFileSEPA).Enabled = abilita
    End Sub

    ''' <summary>
    ''' The requested state applies only when the user has full authorization on the mass-payment
    ''' registration permission; any other level keeps the button disabled. The right-click handler
    ''' also checks this button's Enabled state before offering the batch menu, so the two stay
    ''' linked.
    ''' </summary>
    Private Sub AbilitaBottoneRegistraPagamento(abilita As Boolean)
        If ServiziUsers.GetLoggedUserPermission(mdlCostantiUtente.UID_MY_AUTOR_PAGAMENTI_MASSIVI_USCITA_REGISTRAZIONE) <> BoPermission.boper_Full Then
            cmdRegistraPagamento.Item.Enabled = False
        Else
            cmdRegistraPagamento.Item.Enabled = abilita
        End If
    End Sub

    ''' <summary>
    ''' Fills the payment-method filter with outgoing methods for supplier payments or incoming
    ''' methods for customer payments, after an empty first entry that means no filter. Each pass of
    ''' the Browser loop reads the current record and then advances, so a RecordCount of 0 adds only
    ''' the empty entry.
    ''' </summary>
    Private Sub CaricaComboMetodiPagamento()
        Dim Modalita As WizardPaymentMethods = Nothing
        Select Case True
            Case optTipoPagFornitore.Selected
                Modalita = Common.DAL.PaymentMethodsDM.GetAllUscita()
            Case optTipoPagCliente.Selected
                Modalita = Common.DAL.PaymentMethodsDM.GetAllEntrata()
        End Select
        AddOn.ClearCombo(cboPagamento)
        If Modalita IsNot Nothing Then
            cboPagamento.ValidValues.Add("", "")
            For i As Integer = 1 To Modalita.Browser.RecordCount
                cboPagamento.ValidValues.Add(Modalita.PaymentMethodCode, Modalita.Description)
                Modalita.Browser.MoveNext()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the account combo once, from SetForm, so it is not cleared first. Internal bank
    ''' accounts come first. Only if cash accounts exist does the separator entry follow, with the
    ''' cash accounts after it. Each entry's text is "Name [Code]" and its value is the code.
    ''' </summary>
    Private Sub CaricaContiBanche()
        Dim conti As ChartOfAccounts = ServiziChartOfAccounts.GetContiBancheInterne()
        For i As Integer = 1 To conti.Browser.RecordCount
            cboConto.ValidValues.Add(conti.Code, $"{conti.Name} [{conti.Code}]")
            conti.Browser.MoveNext()
        Next

        conti = ServiziChartOfAccounts.GetContiCassa()
        If conti.Browser.RecordCount > 0 Then
            cboConto.ValidValues.Add(CONTO_BANCA_SEP, "--------- CONTI CASSA ---------")
            For i As Integer = 1 To conti.Browser.RecordCount
                cboConto.ValidValues.Add(conti.Code, $"{conti.Name} [{conti.Code}]")
                conti.Browser.MoveNext()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reloads the payment series that are valid on the given date, starting with an empty entry. A
    ''' Nothing date leaves the combo empty. The data source is reset to "" and then set to the
    ''' default series only when that series is among the valid ones; -1 from GetSerieDefault means
    ''' there is no default. Runs from SetForm with today's date and again whenever the transfer
    ''' date changes.
    ''' </summary>
    Private Sub CaricaComboSerie(ByVal dataRiferimento As Date?)
        AddOn.ClearCombo(cboSerie)

        If dataRiferimento Is Nothing Then Return

        Dim idSerieDefault As Integer = ServiziSeries.GetSerieDefault(BoObjectTypes.oVendorPayments)
        Dim series As IList(Of Series) = ServiziSeries.GetSeriesValide(BoObjectTypes.oVendorPayments, dataRiferimento.Value)

        cboSerie.ValidValues.Add("", "")
        For Each serie As Series In series
            cboSerie.ValidValues.Add(serie.Series.ToString, serie.Name)
        Next

        Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = ""
        If idSerieDefault <> -1 Then
            For Each vv As SAPbouiCOM.ValidValue In cboSerie.ValidValues
                If vv.Value = idSerieDefault.ToString Then
                    Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = vv.Value
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when multiple branches are off, which matches the hidden filter and hidden grid
    ''' column. Otherwise the same branch ids go into both the filter combo and the grid column
    ''' combo, so the column can show branch names for the ids CaricaGriglia writes.
    ''' </summary>
    Private Sub CaricaComboFiliali()
        If Servizi.Context.B1Params.FilialiMultipleAttive = False Then Return

        cboFiliale.ValidValues.Add("", "")
        ColFiliale.ValidValues.Add("", "")
        Dim filiali As BusinessPlaces = ServiziBranches.GetAll()
        For i As Integer = 1 To filiali.Browser.RecordCount
            cboFiliale.ValidValues.Add(filiali.BPLID, filiali.BPLName)
            ColFiliale.ValidValues.Add(filiali.BPLID, filiali.BPLName)
            filiali.Browser.MoveNext()
        Next
    End Sub

    ''' <summary>
    ''' Follows the same pattern as CaricaComboMetodiPagamento: supplier or customer groups
    ''' depending on the selected option, an empty first entry for no filter, and no entries at all
    ''' when neither option is selected.
    ''' </summary>
    Private Sub CaricaComboGruppoBP()
        Dim bps As BusinessPartnerGroups = Nothing
        Select Case True
            Case optTipoPagFornitore.Selected
                bps = ServiziBusinessPartnerGroups.GetAllFornitore()
            Case optTipoPagCliente.Selected
                bps = ServiziBusinessPartnerGroups.GetAllCliente()
        End Select

        AddOn.ClearCombo(cboGruppoBP)
        If bps IsNot Nothing Then
            cboGruppoBP.ValidValues.Add("", "")
            For i As Integer = 1 To bps.Browser.RecordCount
                cboGruppoBP.ValidValues.Add(bps.Code, bps.Name)
                bps.Browser.MoveNext()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the installment count and the sum of residuals, where the sum counts only installments
    ''' in the local currency. The selected total is reset to 0 because a reload leaves every row
    ''' unchecked. Example with local currency EUR: rows of EUR 100, USD 200 and EUR 50 give a count
    ''' of 3 and a total of 150.
    ''' </summary>
    Private Sub CalcolaMostraTotali(lista As IList(Of DtoPagamentoMassivoUscita))
        txtNumeroRate.Value = lista.Count.ToString

        Dim totImportoRate As Decimal = lista.Where(Function(Rata As DtoPagamentoMassivoUscita) Rata.Divisa = Servizi.Context.B1Params.DivisaLocale).
                                                Select(Function(Rata As DtoPagamentoMassivoUscita) Rata.ResiduoRata).
                                                Sum

        txtImportoRate.String = AddOn.MoneyToString(totImportoRate, BoMoneyPrecisionTypes.mpt_Sum)
        txtImportoRateSelezionate.Value = "0"
    End Sub

    ''' <summary>
    ''' Rebuilds the grid by serializing one row per DTO and loading the result as data only, so the
    ''' column definitions from the form XML stay in place. Every row starts unchecked. The payment
    ''' column starts at the DTO's batch amount, so rows already in a batch show that amount. The
    ''' IdDto cell is what ties each row back to _ListaRate in GetDtoByRowIndex.
    ''' </summary>
    Private Sub CaricaGriglia(docs As IList(Of DtoPagamentoMassivoUscita))

        ' Column visibility follows the filters in force when the data is loaded, not later
        ' changes to the checkboxes.
        SetColumnsInBaseAFiltri()

        Dim dt As New B1DataTableStructure.DataTable
        dt.Uid = grdPagamenti.DataTable.UniqueID

        For Each oDoc As DtoPagamentoMassivoUscita In docs
            Dim rwRata As New B1DataTableStructure.Row
            rwRata.AddCell(UID_ColSel, "N")
            rwRata.AddCell(UID_ColCardCode, oDoc.CardCode)
            rwRata.AddCell(UID_ColCardName, oDoc.CardName)
            rwRata.AddCell(UID_ColIbanBpPresente, If(oDoc.IbanBpPresente, "Y", "N"))
            rwRata.AddCell(UID_ColNumRif, oDoc.NumeroRiferimento)
            rwRata.AddCell(UID_ColDataDoc, oDoc.DataDoc)
            rwRata.AddCell(UID_ColTotDoc, oDoc.TotDoc)
            rwRata.AddCell(UID_ColResDoc, oDoc.ResiduoDoc)
            rwRata.AddCell(UID_ColDocEntry, oDoc.DocEntry)
            rwRata.AddCell(UID_ColNumRata, oDoc.NumRata)
            rwRata.AddCell(UID_ColImportoRata, oDoc.ImportoRata)
            rwRata.AddCell(UID_ColResiduoRata, oDoc.ResiduoRata)
            rwRata.AddCell(UID_ColRataStringa, oDoc.RataStringa)
            rwRata.AddCell(UID_ColScadenzaRata, oDoc.ScadenzaRata)
            rwRata.AddCell(UID_ColMetodoPagamento, oDoc.MetodoPagamento)
            rwRata.AddCell(UID_ColPagamentoBloccato, If(oDoc.PagamentoBloccato, "Y", "N"))
            rwRata.AddCell(UID_ColMotivoBloccoPagamento, oDoc.MotivoBloccoPagamento)
            rwRata.AddCell(UID_ColDivisa, oDoc.Divisa)
            rwRata.AddCell(UID_ColTotPag, oDoc.ImportoDistinta)
            rwRata.AddCell(UID_ColDistinta, oDoc.IdDistinta)
            rwRata.AddCell(UID_ColIdRataDistinta, oDoc.IdRataDistinta)
            ' With no branch on the DTO the cell is not written and keeps the column's default
            ' value.
            If oDoc.IdFiliale.HasValue Then
                rwRata.AddCell(UID_ColFiliale, oDoc.IdFiliale.Value)
            End If
            rwRata.AddCell(UID_ColRitenutaAcconto, If(oDoc.CategoriaRitenutaAccontoPagamento, "Y", "N"))
            rwRata.AddCell(UID_ColCodiceProgetto, oDoc.CodiceProgetto)
            rwRata.AddCell(UID_ColCodiceRegolaDistribuzione1, oDoc.CodiceRegolaDistribuzione1)
            rwRata.AddCell(UID_ColCodiceRegolaDistribuzione2, oDoc.CodiceRegolaDistribuzione2)
            rwRata.AddCell(UID_ColCodiceRegolaDistribuzione3, oDoc.CodiceRegolaDistribuzione3)
            rwRata.AddCell(UID_ColCodiceRegolaDistribuzione4, oDoc.CodiceRegolaDistribuzione4)
            rwRata.AddCell(UID_ColCodiceRegolaDistribuzione5, oDoc.CodiceRegolaDistribuzione5)
            rwRata.AddCell(UID_ColIdDto, oDoc.IdDto)
            ' The grid shows a document type code, while the DTO keeps TipoOggetto, which posting
            ' and the link handler use.
            rwRata.AddCell(UID_ColTipoDoc, Common.Servizi.ServiziDocumento.GetCodiceTipoDocumento(oDoc.TipoOggetto))
            rwRata.AddCell(UID_ColNumeroDoc, oDoc.NumDoc)
            rwRata.AddCell(UID_ColOsservazioni, oDoc.Osservazioni)
            rwRata.AddCell(UID_ColCIG, oDoc.CIG)
            rwRata.AddCell(UID_ColCUP, oDoc.CUP)

            dt.Rows.Add(rwRata)
        Next

        grdPagamenti.DataTable.LoadSerializedXML(BoDataTableXmlSelect.dxs_DataOnly, dt.Serialize)

    End Sub

    ''' <summary>
    ''' Offers the batch submenu only before the menu opens, only on a data row of the check column,
    ''' and only while the register button is enabled. It is therefore not offered for closed
    ''' batches or to users without full authorization. Any other right-click on this form removes
    ''' the submenu, so it does not appear elsewhere.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID <> FormUniqueID Then
            Exit Sub
        End If

        Try
            If eventInfo.BeforeAction AndAlso
                    eventInfo.ItemUID = UID_grdPagamenti AndAlso
                    eventInfo.Row <> -1 AndAlso
                    eventInfo.ColUID = UID_ColSel AndAlso
                    cmdRegistraPagamento.Item.Enabled Then
                CreaMenuContestualeDistinta()

            Else
                RimuoviMenuContestuale()
            End If
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a popup under menu "1280" holding the five batch commands. Their UIDs are the ones
    ''' dispatched in SBO_Application_MenuEvent and removed again in RimuoviMenuContestuale.
    ''' </summary>
    Private Sub CreaMenuContestualeDistinta()
        Dim mnuDistinta As SAPbouiCOM.Menus = sboApp.Menus.Item("1280").SubMenus.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM, UID_ColDistinta, BoMenuType.mt_POPUP, 1).SubMenus
        mnuDistinta.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_GENERA, "Genera nuova", BoMenuType.mt_STRING, 1)
        mnuDistinta.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_AGGIUNGIRATE, "Aggiungi rate selezionate rate alla distinta", BoMenuType.mt_STRING, 2)
        mnuDistinta.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_RIMUOVIRATE, "Rimuovi rate selezionate dalla distinta", BoMenuType.mt_STRING, 3)
        mnuDistinta.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_SBLOCCA, "Sblocca", BoMenuType.mt_STRING, 4)
        mnuDistinta.Add(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_ELIMINA, "Elimina", BoMenuType.mt_STRING, 5)
    End Sub

    ''' <summary>
    ''' Removes the child entries before the popup that contains them.
    ''' </summary>
    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_ELIMINA)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_GENERA)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_RIMUOVIRATE)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_AGGIUNGIRATE)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_SBLOCCA)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DISTINTAPM)
    End Sub

    ''' <summary>
    ''' The menu event carries no form id, so the Form.Selected check limits it to this form while
    ''' it is the active one. Commands run only after the menu action has completed.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

        If Not Form.Selected Then Exit Sub
        If pVal.BeforeAction Then Exit Sub

        Select Case pVal.MenuUID

            Case mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_GENERA
                GeneraDistinta()
            Case mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_AGGIUNGIRATE
                AggiungiRateDistinta()
            Case mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_RIMUOVIRATE
                RimuoviRateDistinta()
            Case mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_ELIMINA
                EliminaDistinte()
            Case mdlCostantiUtente.UID_MY_MENU_DISTINTAPM_SBLOCCA
                SbloccaDistinta()
        End Select

    End Sub

    ''' <summary>
    ''' Central item event handler. Before-action events can veto a change by setting BubbleEvent to
    ''' False; after-action events run the button commands and keep the totals in step with the
    ''' grid.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> FormUniqueID Then Exit Sub

        If pVal.BeforeAction = True Then

            ' Applies to every before-action event on the check column of a data row. Shift is
            ' refused, and a row that is about to be checked (it still holds "N") must pass
            ' IsRigaSelezionabile, otherwise the change is refused and the reason is shown.
            If pVal.ItemUID = UID_grdPagamenti AndAlso
            pVal.Row > -1 AndAlso
            pVal.ColUID = UID_ColSel Then

                If pVal.Modifiers = BoModifiersEnum.mt_SHIFT Then
                    BubbleEvent = False
                    Return
                End If

                Dim oDT As SAPbouiCOM.DataTable = grdPagamenti.DataTable
                If oDT.GetValue(UID_ColSel, pVal.Row).ToString = "N" Then
                    Dim msg As String = ""
                    If Not IsRigaSelezionabile(pVal.Row, oDT, msg) Then
                        BubbleEvent = False
                        StatusBarMsg(msg, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    End If
                End If

            End If

            Select Case pVal.EventType
                Case BoEventTypes.et_KEY_DOWN
                    Select Case pVal.ItemUID
                        Case UID_grdPagamenti
                            If pVal.Row > -1 Then
                                ' Typing in the payment column is refused unless the row is
                                ' checked and not yet in a batch, because batch rows keep their
                                ' batch amount.
                                If pVal.ColUID = UID_ColTotPag Then
                                    If grdPagamenti.DataTable.GetValue(UID_ColSel, pVal.Row).ToString = "N" Then
                                        BubbleEvent = False
                                        StatusBarMsg("Selezionare la rata per poter indicare l'importo del pagamento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                                        Exit Sub
                                    End If
                                    If Not String.IsNullOrEmpty(grdPagamenti.DataTable.GetValue(UID_ColDistinta, pVal.Row)) Then
                                        BubbleEvent = False
                                        StatusBarMsg("La rata è già inclusa in una distinta: non è possibile modificare l'importo del pagamento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                                        Exit Sub
                                    End If
                                End If
                            End If
                    End Select

                ' An amount greater than the installment residual fails validation and the value
                ' is rejected. For example, with a residual of 120, typing 150 is refused while
                ' 120 or less passes.
                Case BoEventTypes.et_VALIDATE
                    Select Case pVal.ItemUID
                        Case UID_grdPagamenti
                            If pVal.Row > -1 Then
                                Select Case pVal.ColUID
                                    Case UID_ColTotPag
                                        If CDbl(grdPagamenti.DataTable.GetValue(UID_ColTotPag, pVal.Row)) > CDbl(grdPagamenti.DataTable.GetValue(UID_ColResiduoRata, pVal.Row)) Then
                                            BubbleEvent = False
                                            StatusBarMsg("L'importo del pagamento non può superare il residuo della rata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                                            Exit Sub
                                        End If
                                End Select
                            End If
                    End Select

                ' Sets the link type from the row's DTO just before the link opens, so both sales
                ' and purchase documents open in their own window. If no DTO matches the row, the
                ' type is set to Nothing.
                Case BoEventTypes.et_MATRIX_LINK_PRESSED
                    If pVal.ColUID = UID_ColDocEntry Then
                        ColDocEntry.LinkedObjectType = GetDtoByRowIndex(pVal.Row)?.TipoOggetto
                    End If

            End Select

        Else
            Select Case pVal.EventType
                Case BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdCaricaDocumenti
                            Manage_cmdCaricaDocumenti_Click()
                        Case UID_cmdRegistraPagamento
                            Manage_cmdRegistraPagamento_Click()
                        Case UID_cmdCreaFileSEPA
                            Manage_cmdCreaFileSEPA_Click()
                        Case UID_grdPagamenti
                            ' After the action the cell already holds the new value, so "Y" means
                            ' the row has just been checked.
                            If pVal.ColUID = UID_ColSel AndAlso pVal.Row > -1 Then
                                SelColChecked(grdPagamenti.DataTable.GetValue(UID_ColSel, pVal.Row).ToString() = "Y", pVal.Row)
                            End If
                        Case UID_cmdSelezionaTutto
                            SelezionaTutto(True)
                        Case UID_cmdDeselezionaTutto
                            SelezionaTutto(False)
                        Case UID_cmdRicercaDistinta
                            RicercaDistinta()
                        ' Switching between supplier and customer reloads the payment methods, the
                        ' choose-from-list condition and the BP groups, which all depend on the
                        ' side. The grid is emptied only when the user presses the button, not on
                        ' an inner event.
                        Case UID_optTipoPagFornitore, UID_optTipoPagCliente
                            CaricaComboMetodiPagamento()
                            SetCflBPConditions()
                            CaricaComboGruppoBP()
                            If Not pVal.InnerEvent Then
                                SbiancaGriglia()
                            End If
                    End Select

                Case BoEventTypes.et_KEY_DOWN
                    Select Case pVal.ItemUID
                        Case UID_grdPagamenti
                            'check con spacebar
                            If pVal.ColUID = UID_ColSel AndAlso
                                    pVal.CharPressed = 32 AndAlso
                                    pVal.Row > -1 Then
                                SelColChecked(grdPagamenti.DataTable.GetValue(UID_ColSel, pVal.Row).ToString() = "Y", pVal.Row)
                            End If
                    End Select

                Case BoEventTypes.et_VALIDATE
                    Select Case pVal.ItemUID
                        Case UID_txtCodBp
                            ' Clearing the BP code also clears the name, because the name is
                            ' filled only by the choose-from-list.
                            If txtCodBP.Value.Trim = "" Then
                                AddOn.SetUdsValue(Form, UID_txtRagSoc, "")
                            End If
                        Case UID_grdPagamenti
                            If pVal.ColUID = UID_ColTotPag AndAlso
                                pVal.Row > -1 Then
                                CalcolaMostraImportoRateSelezionate()
                            End If
                        ' Series depend on the date, so they are reloaded only when the transfer
                        ' date has actually changed.
                        Case UID_txtDataBonifico
                            If pVal.ItemChanged Then
                                CaricaComboSerie(AddOn.StringToNullableDate(txtDataBonifico.String))
                            End If
                    End Select

                Case BoEventTypes.et_COMBO_SELECT
                    If pVal.ItemUID = UID_cboPagamento Then
                        ' Picking a payment method proposes that method's GL account, unless a
                        ' batch has locked the account combo.
                        SetDefaultConto()
                    End If

                ' Focus and activation events stop here without further handling.
                Case BoEventTypes.et_FORM_ACTIVATE, BoEventTypes.et_FORM_DEACTIVATE, BoEventTypes.et_GOT_FOCUS, BoEventTypes.et_LOST_FOCUS
                    Exit Sub
                Case BoEventTypes.et_CHOOSE_FROM_LIST
                    Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent = pVal
                    ' Only the after-action event that returns a selection is handled; the code
                    ' and name are taken from the first selected row.
                    If oCFLEvento.BeforeAction OrElse oCFLEvento.SelectedObjects Is Nothing Then Exit Sub
                    Select Case oCFLEvento.ChooseFromListUID
                        Case "CFL_BP"
                            SetUdsValue(Form, UID_txtCodBp, oCFLEvento.SelectedObjects.GetValue(UID_ColCardCode, 0).ToString())
                            SetUdsValue(Form, UID_txtRagSoc, oCFLEvento.SelectedObjects.GetValue(UID_ColCardName, 0).ToString())
                    End Select
                Case BoEventTypes.et_FORM_RESIZE
                    SetColumnsWidth()
                Case BoEventTypes.et_FORM_CLOSE
                    SalvaParametri()
                ' Unload undoes SetEventFilters and AddHandlers, so a closed form stops receiving
                ' application events.
                Case BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clears the caption of the link column. The branch column follows the multiple-branches
    ''' setting, is read-only, and shows descriptions for the ids stored in it.
    ''' </summary>
    Private Sub SetGrid()
        grdPagamenti.Columns.Item(UID_ColDocEntry).TitleObject.Caption = ""
        ColFiliale.Visible = Servizi.Context.B1Params.FilialiMultipleAttive
        ColFiliale.Editable = False
        ColFiliale.DisplayType = BoComboDisplayType.cdt_Description

        SetColumnsInBaseAFiltri()

        GridHelper.ImpostaColonneRegoleDiDistribuzione(grdPagamenti, UID_ColCodiceRegolaDistribuzione1, UID_ColCodiceRegolaDistribuzione2, UID_ColCodiceRegolaDistribuzione3, UID_ColCodiceRegolaDistribuzione4, UID_ColCodiceRegolaDistribuzione5)
    End Sub

    ''' <summary>
    ''' Fixed widths for the check column and the link column, applied again on every resize.
    ''' </summary>
    Private Sub SetColumnsWidth()
        grdPagamenti.Columns.Item(UID_ColSel).Width = 27
        grdPagamenti.Columns.Item(UID_ColDocEntry).Width = 17
    End Sub

    ''' <summary>
    ''' The blocked-payment columns appear only when blocked payments are included in the filter,
    ''' and the withholding column only for supplier payments.
    ''' </summary>
    Private Sub SetColumnsInBaseAFiltri()
        With grdPagamenti.Columns
            .Item(UID_ColPagamentoBloccato).Visible = chkIncludiPagamentiBloccati.Checked
            .Item(UID_ColMotivoBloccoPagamento).Visible = chkIncludiPagamentiBloccati.Checked
            .Item(UID_ColRitenutaAcconto).Visible = optTipoPagFornitore.Selected
        End With
    End Sub

    ''' <summary>
    ''' True makes the payment column read-only and disables both registering and SEPA creation.
    ''' False enables them again, still subject to the permission check inside
    ''' AbilitaBottoneRegistraPagamento.
    ''' </summary>
    Private Sub SetModalitaDistintaChiusa(distintaChiusa As Boolean)
        Dim editable = Not distintaChiusa
        grdPagamenti.Columns.Item(UID_ColTotPag).Editable = editable
        AbilitaBottoneRegistraPagamento(editable)
        AbilitaBottoneCreaFileSEPA(editable)
    End Sub

    ''' <summary>
    ''' Returns False with a reason for rows that may not be checked: blocked payments, and rows
    ''' whose currency differs from the local one. SelezionaTutto passes Nothing for the message and
    ''' ignores it.
    ''' </summary>
    Private Function IsRigaSelezionabile(row As Integer, dt As SAPbouiCOM.DataTable, ByRef messaggio As String) As Boolean

        'pagamento bloccato
        If dt.GetValue(UID_ColPagamentoBloccato, row).ToString = "Y" Then
            messaggio = "Il pagamento della fattura selezionata risulta bloccato."
            Return False
        End If

        'divisa diversa dalla divisa di sistema
        If dt.GetValue(UID_ColDivisa, row).ToString <> Servizi.Context.B1Params.DivisaLocale Then
            messaggio = "La funzione attualmente non supporta documenti con divisa diversa da " & Servizi.Context.B1Params.DivisaLocale & "."
            Return False
        End If

        'tutto ok
        messaggio = ""
        Return True
    End Function

    'Seleziona/deseleziona tutto quello che è selezionabile
    Private Sub SelezionaTutto(ByVal sel As Boolean)

        ' With no rows there is nothing to do. Otherwise, rows that fail IsRigaSelezionabile are
        ' left untouched in both directions, so unchecking all also skips them. The selected total
        ' is computed once after the loop rather than once per row.
        If grdPagamenti.Rows.Count = 0 Then Exit Sub

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        With grdPagamenti.DataTable

            Try
                Form.Freeze(True)

                For i As Integer = 0 To .Rows.Count - 1

                    If IsRigaSelezionabile(i, grdPagamenti.DataTable, Nothing) Then
                        .SetValue(UID_ColSel, i, IIf(sel, "Y", "N").ToString)
                        ' Applies the amount and highlight rules of _SelColChecked for the value
                        ' just written into the cell.
                        _SelColChecked(sel, i, grdPagamenti.DataTable)
                    End If

                Next

                CalcolaMostraImportoRateSelezionate()

                grdPagamenti.Columns.Item(UID_ColCardCode).Click(0)

                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short)

            Catch ex As Exception
                StatusBarMsg("", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_None)
                Throw
            Finally
                Form.Freeze(False)
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Single-row path used by clicks and the space bar. It updates the row and then the selected
    ''' total inside one freeze, so both changes are drawn once.
    ''' </summary>
    Private Sub SelColChecked(ByVal checked As Boolean, ByVal row As Integer)
        Form.Freeze(True)
        Try
            Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
            _SelColChecked(checked, row, dt)
            CalcolaMostraImportoRateSelezionate()
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the payment column and the grid's row highlight in step with the check mark. Checking
    ''' fills a zero amount with the residual (amount 0 with residual 80 becomes 80), while a typed
    ''' amount or a batch amount is kept. Unchecking zeros the amount only for rows without a batch,
    ''' so batch rows keep their batch amount.
    ''' </summary>
    Private Sub _SelColChecked(ByVal checked As Boolean, ByVal row As Integer, dt As SAPbouiCOM.DataTable)

        If checked Then
            'selezione della riga
            'popola la colonna di importo da pagare se non valorizzata
            If CDbl(dt.GetValue(UID_ColTotPag, row)) = 0 Then
                Dim impResiduo As Double = dt.GetValue(UID_ColResiduoRata, row)
                dt.SetValue(UID_ColTotPag, row, impResiduo)
            End If
            grdPagamenti.Rows.SelectedRows.Add(row)
        Else
            'deselezione della riga
            'rimuove l'importo da pagare se non associato ad una distinta
            If String.IsNullOrEmpty(dt.GetValue(UID_ColDistinta, row)) Then
                dt.SetValue(UID_ColTotPag, row, 0)
            End If
            grdPagamenti.Rows.SelectedRows.Remove(row)
        End If

    End Sub

    ''' <summary>
    ''' Sums the payment column of the checked rows only. For example, checked rows of 80 and 20
    ''' plus an unchecked row of 50 give 100.
    ''' </summary>
    Private Sub CalcolaMostraImportoRateSelezionate()
        Dim importoSelezionato As Decimal = 0
        With grdPagamenti.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                If CStr(.GetValue(UID_ColSel, i)) = "Y" Then importoSelezionato += CDec(.GetValue(UID_ColTotPag, i))
            Next
        End With
        txtImportoRateSelezionate.String = AddOn.MoneyToString(importoSelezionato, BoMoneyPrecisionTypes.mpt_Sum)
    End Sub

    ''' <summary>
    ''' Load button: runs SetData, then reports either no rows or success. Validation messages go to
    ''' the status bar, and other errors go to a message box with the full exception text.
    ''' </summary>
    Private Sub Manage_cmdCaricaDocumenti_Click()
        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)
        Try
            SetData()
            If grdPagamenti.Rows.Count = 0 Then
                StatusBarMsg("Nessun documento trovato.")
            Else
                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If
        Catch exVal As ValidationException
            StatusBarMsg(exVal.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Posts payments after confirmation. It builds the list of checked rows that have an amount
    ''' and validates it. It then posts all payments and closes the batch inside one transaction, so
    ''' a failure in any payment rolls back every payment and the batch closing. Afterwards it
    ''' offers to reload the documents.
    ''' </summary>
    Private Sub Manage_cmdRegistraPagamento_Click()
        If sboApp.MessageBox($"Si conferma la registrazione dei pagamenti in uscita {If(chkCreaUnPagamentoPerOgniRata.Checked, "(un pagamento per ogni rata)", "")} ?", 1, "Si", "No") <> 1 Then Exit Sub

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        ' CreateSaveList and ControllaDati run before the transaction starts, so a failed check
        ' leaves nothing to roll back.
        Dim rate As IList(Of DtoPagamentoMassivoUscita) = CreateSaveList()

        If Not ControllaDati(rate) Then Exit Sub

        Try
            Company.StartTransaction()

            Salva(rate)

            ChiudiDistinta(rate)

            Company.EndTransaction(BoWfTransOpt.wf_Commit)

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

            If sboApp.MessageBox("Aggiornare l'elenco dei documenti?", 1, "Si", "No") = 1 Then
                Manage_cmdCaricaDocumenti_Click()
            End If

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            If Company.InTransaction Then Company.EndTransaction(BoWfTransOpt.wf_RollBack)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the account to the GL account of the chosen payment method. This is skipped while a
    ''' batch has locked the combo. An empty or unknown method clears the account.
    ''' </summary>
    Private Sub SetDefaultConto()
        If Not cboConto.Item.Enabled Then Return

        Dim idConto As String = AddOn.GetUdsValue(Form, UID_cboPagamento)
        If idConto.Length = 0 Then
            AddOn.SetUdsValue(Form, UID_cboConto, "")
            Return
        End If
        Dim Modalita As WizardPaymentMethods = Company.GetBusinessObject(BoObjectTypes.oWizardPaymentMethods)
        If Modalita.GetByKey(idConto) Then
            Try
                cboConto.Select(Modalita.GLAccount, BoSearchKey.psk_ByValue)
            Catch ex As Exception
            End Try
        Else
            AddOn.SetUdsValue(Form, UID_cboConto, "")
        End If
    End Sub

    ''' <summary>
    ''' Runs its checks in order and stops at the first failure, moving focus to the field
    ''' concerned. The checks are: a non-zero selected total, a transfer date, a series, and a real
    ''' account (not the separator). When all rates belong to one batch with a bank account, the
    ''' chosen account must match it. The service-level checks in ControllaDatiRate come last.
    ''' </summary>
    Private Function ControllaDati(rate As IList(Of DtoPagamentoMassivoUscita)) As Boolean

        'importo = zero
        If Val(txtImportoRateSelezionate.Value) = 0 Then
            StatusBarMsg("L'importo totale dei pagamenti non può essere 0.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If


        'data bonifico
        If txtDataBonifico.Value.Trim = "" Then
            txtDataBonifico.Active = True
            StatusBarMsg("Indicare la data del bonifico.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        'controllo serie
        If cboSerie.Selected Is Nothing OrElse cboSerie.Selected.Value = "" Then
            cboSerie.Active = True
            StatusBarMsg("Indicare la serie di numerazione per il pagamento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        'controllo conto
        If cboConto.Selected Is Nothing OrElse cboConto.Selected.Value = "" OrElse cboConto.Selected.Value = CONTO_BANCA_SEP Then
            cboConto.Active = True
            StatusBarMsg("Indicare un conto Co.Ge. valido.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        'controlla che il conto coincida con quello nell'eventuale distinta
        If IsSingolaDistinta(rate) Then
            Dim Distinta As BO.DistintaPagamentoMassivo = ServiziDistintaPagamentoMassivo.GetByKey(rate.First.IdDistinta)
            If Not String.IsNullOrWhiteSpace(Distinta.CodiceContoCoGeBancaInterna) AndAlso cboConto.Selected.Value <> Distinta.CodiceContoCoGeBancaInterna Then
                cboConto.Active = True
                StatusBarMsg("Il conto co.ge. differisce dalla banca dichiarata nel file SEPA.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                Return False
            End If
        End If

        Return ControllaDatiRate(rate)
    End Function

    ''' <summary>
    ''' Finds the DTO for a grid row through IdDto and copies the row's payment amount and batch id
    ''' onto it, so the shared item in _ListaRate carries the edits made in the grid. Returns
    ''' Nothing when _ListaRate holds no matching id.
    ''' </summary>
    Private Function GetDtoByRowIndex(rowIndex As Integer) As DtoPagamentoMassivoUscita
        Dim dt = grdPagamenti.DataTable
        Dim idDto As String = dt.GetValue(UID_ColIdDto, rowIndex)
        Dim dto As DtoPagamentoMassivoUscita = _ListaRate.FirstOrDefault(Function(d As DtoPagamentoMassivoUscita) d.IdDto = idDto)

        If dto IsNot Nothing Then
            dto.ImportoPagamento = dt.GetValue(UID_ColTotPag, rowIndex)
            dto.IdDistinta = dt.GetValue(UID_ColDistinta, rowIndex)
        End If

        Return dto
    End Function

    ''' <summary>
    ''' Collects the DTOs of rows that are checked and have an amount above 0, so checked rows with
    ''' 0 are left out. A row whose DTO cannot be found stops the whole collection with a
    ''' ValidationException asking for a reload.
    ''' </summary>
    Private Function CreateSaveList() As IList(Of DtoPagamentoMassivoUscita)
        Dim rateDaPagare As New List(Of DtoPagamentoMassivoUscita)

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
        For i As Integer = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                If CDec(dt.GetValue(UID_ColTotPag, i)) > 0 Then

                    Dim rata As DtoPagamentoMassivoUscita = GetDtoByRowIndex(i)

                    If rata Is Nothing Then
                        Throw New ValidationException($"Rata indice {i} non trovata.{vbNewLine}Ricaricare l'elenco delle rate.")
                    End If

                    rateDaPagare.Add(rata)
                End If
            End If
        Next

        Return rateDaPagare
    End Function

    ''' <summary>
    ''' Posts one payment per group, keyed on CardCode and branch, plus "type-DocEntry-installment"
    ''' when "one payment per installment" is checked. Example: supplier F1 with rates of 100 and 50
    ''' in the same branch gives one payment with TransferSum 150 and two lines. With the checkbox
    ''' on, the same rates give two payments, of 100 and 50.
    ''' </summary>
    Private Sub Salva(lista As IList(Of DtoPagamentoMassivoUscita))
        Dim groupedByVendor = From Rata In lista
                              Group By Rata.CardCode, Rata.IdFiliale, SplitRata = If(chkCreaUnPagamentoPerOgniRata.Checked, $"{Rata.TipoOggetto}-{Rata.DocEntry}-{Rata.NumRata}", "")
                              Into Rate = Group, TotPagamento = Sum(Rata.ImportoPagamento)

        For Each BP In groupedByVendor

            Dim oPagamento As Payments
            ' Supplier and customer payments both use the vendor payments object; DocType decides
            ' which side CardCode belongs to.
            oPagamento = Company.GetBusinessObject(BoObjectTypes.oVendorPayments)

            'Testata
            oPagamento.Series = CInt(cboSerie.Selected.Value)
            Select Case True
                Case optTipoPagFornitore.Selected
                    oPagamento.DocType = BoRcptTypes.rSupplier
                Case optTipoPagCliente.Selected
                    oPagamento.DocType = BoRcptTypes.rCustomer
            End Select
            oPagamento.CardCode = BP.CardCode
            ' The document, due, tax and transfer dates all come from the transfer date field, and
            ' VatDate copies DocDate.
            oPagamento.DocDate = AddOn.StringToDate(txtDataBonifico.String)
            oPagamento.DueDate = AddOn.StringToDate(txtDataBonifico.String)
            oPagamento.TaxDate = AddOn.StringToDate(txtDataBonifico.String)
            oPagamento.VatDate = oPagamento.DocDate
            oPagamento.HandWritten = BoYesNoEnum.tNO
            oPagamento.TransferAccount = cboConto.Selected.Value
            oPagamento.TransferDate = AddOn.StringToDate(txtDataBonifico.String)
            oPagamento.TransferReference = txtRiferimento.Value
            oPagamento.TransferSum = BP.TotPagamento
            ' CounterReference always gets exactly 8 characters: "ABC" is padded with five spaces,
            ' and "RIFERIMENTO1" is cut to "RIFERIME".
            oPagamento.CounterReference = txtRiferimento.Value.PadRight(8).Substring(0, 8)
            ' The branch is set only for groups whose key has a branch id.
            If BP.IdFiliale.HasValue Then
                oPagamento.BPLID = BP.IdFiliale.Value
            End If

            'Righe
            Dim bPrimaRiga As Boolean = True
            For Each rata As DtoPagamentoMassivoUscita In BP.Rate
                If Not bPrimaRiga Then
                    oPagamento.Invoices.Add()
                End If
                ' Only sales invoices, sales credit notes and purchase invoices map to a line
                ' type. Any other object type throws, which the caller turns into a rollback of
                ' the whole transaction.
                Select Case rata.TipoOggetto
                    Case BoObjectTypes.oInvoices
                        oPagamento.Invoices.InvoiceType = BoRcptInvTypes.it_Invoice
                    Case BoObjectTypes.oCreditNotes
                        oPagamento.Invoices.InvoiceType = BoRcptInvTypes.it_CredItnote
                    Case BoObjectTypes.oPurchaseInvoices
                        oPagamento.Invoices.InvoiceType = BoRcptInvTypes.it_PurchaseInvoice
                    Case Else
                        Throw New ValidationException($"Tipo oggetto '{rata.TipoOggetto}' non supportato.")
                End Select
                oPagamento.Invoices.DocEntry = rata.DocEntry
                oPagamento.Invoices.SumApplied = rata.ImportoPagamento
                oPagamento.Invoices.InstallmentId = rata.NumRata
                bPrimaRiga = False
            Next

            ' A non-zero result from Add means the payment was rejected. The error code and
            ' description are put into the exception, which the caller logs before rolling back.
            If oPagamento.Add <> 0 Then
                Throw New ApplicationException(Company.GetLastErrorCode() & " " & Company.GetLastErrorDescription)
            End If

            ' The COM object is released after each payment, before the next group creates a new
            ' one.
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oPagamento)
            sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
        Next
    End Sub

    ''' <summary>
    ''' Closes the batch only when every posted rate comes from the same one; mixed or batch-less
    ''' sets leave all batches as they are.
    ''' </summary>
    Private Sub ChiudiDistinta(rate As IList(Of DtoPagamentoMassivoUscita))
        If IsSingolaDistinta(rate) Then
            'chiude la distinta se è presente
            DAL.DistintaPagamentoMassivoDM.ChiudiDistinta(rate.First.IdDistinta, True)
        End If
    End Sub

    ''' <summary>
    ''' Delegates to ValidaRegistraPagamento and shows its message on failure. Both registering and
    ''' SEPA creation use this check.
    ''' </summary>
    Private Function ControllaDatiRate(rate As IList(Of DtoPagamentoMassivoUscita)) As Boolean
        Dim msg As String = ""
        If Not ServiziPagamentoMassivoUscita.ValidaRegistraPagamento(rate, msg) Then
            StatusBarMsg(msg, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Empties _ListaRate and the grid and resets both totals. The option button handler calls it
    ''' so that rows loaded for the other side cannot stay on screen.
    ''' </summary>
    Private Sub SbiancaGriglia()
        Form.Freeze(True)
        Try
            _ListaRate = New List(Of BO.DtoPagamentoMassivoUscita)
            CaricaGriglia(_ListaRate)
            CalcolaMostraTotali(_ListaRate)
            CalcolaMostraImportoRateSelezionate()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' SEPA creation requires a non-zero total, valid rates, all rates in one batch, and every grid
    ''' row included. Example: with 5 grid rows and 4 checked, the 4 rates fail the count. A checked
    ''' row with amount 0 also counts as missing, because CreateSaveList skips it.
    ''' </summary>
    Private Function ControllaDatiCreaFileSEPA(rate As IList(Of DtoPagamentoMassivoUscita)) As Boolean
        If Val(txtImportoRateSelezionate.Value) = 0 Then
            StatusBarMsg("L'importo totale dei pagamenti non può essere 0.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        If Not ControllaDatiRate(rate) Then Return False

        If Not IsSingolaDistinta(rate) Then
            StatusBarMsg("L'operazione è supportata solo a fronte di una singola distinta.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        If rate.Count <> grdPagamenti.Rows.Count Then
            StatusBarMsg("E' necessario selezionare tutte le rate.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens the SEPA file form for the validated rates, owned by this form; its FileSepaGenerato
    ''' event comes back to FileSepaGeneratoHandler.
    ''' </summary>
    Private Sub Manage_cmdCreaFileSEPA_Click()
        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        Dim rate As IList(Of DtoPagamentoMassivoUscita) = CreateSaveList()

        If Not ControllaDatiCreaFileSEPA(rate) Then Exit Sub

        Try
            Dim frm As New frmPagamentiMassiviUscitaCreaFileSepa(rate)
            frm.SetOwner(FormUniqueID)
            AddHandler frm.FileSepaGenerato, AddressOf FileSepaGeneratoHandler
            frm.Show()
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Detaches itself, so it runs once for each SEPA form opened. It then disables the SEPA button
    ''' for a single-batch list, the same state SetData gives a locked batch.
    ''' </summary>
    Private Sub FileSepaGeneratoHandler(sender As frmPagamentiMassiviUscitaCreaFileSepa, rate As IList(Of DtoPagamentoMassivoUscita))
        RemoveHandler sender.FileSepaGenerato, AddressOf FileSepaGeneratoHandler
        If IsSingolaDistinta(rate) Then
            AbilitaBottoneCreaFileSEPA(False)
        End If
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

    ''' <summary>
    ''' True only when the list is not empty, the first rate has a batch id, and all rates share
    ''' that id. Examples: "00000012" and "00000012" give True; "00000012" and "" give False because
    ''' there are two distinct values; an empty list gives False.
    ''' </summary>
    Private Function IsSingolaDistinta(rate As IList(Of DtoPagamentoMassivoUscita)) As Boolean
        'controllo che le rate sotto elaborazione appartengano ad una sola distinta
        If Not rate.Any OrElse
                String.IsNullOrWhiteSpace(rate.First.IdDistinta) OrElse
                rate.Select(Function(R As DtoPagamentoMassivoUscita) R.IdDistinta).Distinct.Count <> 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Needs at least one checked row, and no checked row may already be in a batch. The first
    ''' checked batch row stops the check with its message.
    ''' </summary>
    Private Function ControllaDatiGeneraAggiungiRateDistinta() As Boolean
        'controllo che ci siano rate selezionate
        Dim selezionata As Boolean
        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
        For i As Integer = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                selezionata = True

                If dt.GetValue(UID_ColDistinta, i).ToString <> "" Then
                    StatusBarMsg("Ad alcune delle rate selezionate è già associata una distinta.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Return False
                End If

            End If
        Next

        If Not selezionata Then
            StatusBarMsg("Nessuna rata selezionata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies the type, DocEntry, installment number and ImportoPagamento. The amount matches the
    ''' grid only because callers obtain the DTO through GetDtoByRowIndex, which copies it from the
    ''' payment column.
    ''' </summary>
    Private Function BuildRataDistintaFromDtoPagamento(dto As DtoPagamentoMassivoUscita) As DistintaPagamentoMassivoRata
        Dim rata As New DistintaPagamentoMassivoRata
        rata.ObjType = dto.TipoOggetto
        rata.DocEntry = dto.DocEntry
        rata.InstallmentId = dto.NumRata
        rata.ImportoDaPagare = dto.ImportoPagamento
        Return rata
    End Function

    ''' <summary>
    ''' Creates a new outgoing-payment batch dated today from all checked rows, after validation and
    ''' confirmation. Each checked row becomes a batch rate with its current grid amount. The batch
    ''' id shown and written to the rows is read from the object after Crea.
    ''' </summary>
    Private Sub GeneraDistinta()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        If Not ControllaDatiGeneraAggiungiRateDistinta() Then Return

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable

        If sboApp.MessageBox("Confermi la generazione della distinta?", 1, "Si", "No") <> 1 Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        Try
            Form.Freeze(True)

            Dim distinta As New DistintaPagamentoMassivo
            distinta.TipoPagamento = EnTipoPagamento.PagamentoMassivoUscita
            distinta.DataCreazione = Date.Today

            For i As Integer = 0 To dt.Rows.Count - 1
                If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                    Dim rataDto As DtoPagamentoMassivoUscita
                    rataDto = GetDtoByRowIndex(i)
                    Dim rata As DistintaPagamentoMassivoRata = BuildRataDistintaFromDtoPagamento(rataDto)
                    distinta.Rate.Add(rata)
                End If
            Next

            DAL.DistintaPagamentoMassivoDM.Crea(distinta)

            ' Only the batch column is written here. The batch-rate id column stays empty until a
            ' reload, which is why ControllaDatiEliminaRimuovi asks for a reload before removing
            ' or deleting.
            AssegnaDistinta(distinta.Id)

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            sboApp.MessageBox($"Generata distinta numero: {distinta.Id}")

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the checked rows to an existing batch whose id the user types in. Unknown, locked and
    ''' closed batches are refused before confirmation is asked.
    ''' </summary>
    Private Sub AggiungiRateDistinta()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        If Not ControllaDatiGeneraAggiungiRateDistinta() Then Return

        Dim idDistinta As String = UiUtils.InputBox("Inserire la distinta alla quale aggiungere le rate", "Distinta:", "", BoDataType.dt_SHORT_TEXT, 250, "", "")
        If idDistinta.Trim = "" Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        ' Ids are stored as 8 zero-padded characters, so a typed "12" becomes "00000012".
        idDistinta = idDistinta.PadLeft(8, "0"c)

        Dim distinta As DistintaPagamentoMassivo = DAL.DistintaPagamentoMassivoDM.GetByKey(idDistinta)
        ' An unknown id comes back as a DistintaPagamentoMassivoSconosciuta object rather than
        ' Nothing, so the check is on its type.
        If TypeOf (distinta) Is DistintaPagamentoMassivoSconosciuta Then
            StatusBarMsg("Distinta non esistente.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        If distinta.Bloccata Then
            StatusBarMsg("Operazione impossibile: la distinta è bloccata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return
        End If

        If distinta.Chiusa Then
            StatusBarMsg("Operazione impossibile: la distinta è chiusa.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return
        End If

        'controllo formale che le fatture possano stare nella distinta
        Select Case distinta.TipoBusinessPartner

            Case EnTipoBusinessPartner.Fornitore
                If _ListaRate.Any(Function(d) d.TipoOggetto = BoObjectTypes.oInvoices OrElse d.TipoOggetto = BoObjectTypes.oCreditNotes) Then
                    StatusBarMsg($"La distinta è di tipo {distinta.TipoBusinessPartner.ToString}: non è compatibile con i documenti in elaborazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Return
                End If

            Case EnTipoBusinessPartner.Cliente
                If _ListaRate.Any(Function(d) d.TipoOggetto = BoObjectTypes.oPurchaseInvoices OrElse d.TipoOggetto = BoObjectTypes.oPurchaseCreditNotes) Then
                    StatusBarMsg($"La distinta è di tipo {distinta.TipoBusinessPartner.ToString}: non è compatibile con i documenti in elaborazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Return
                End If

        End Select

        If sboApp.MessageBox($"Confermi l'aggiunta delle rate alla distinta {idDistinta} ?", 1, "Si", "No") <> 1 Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable

        Try
            Form.Freeze(True)

            'crea le nuove righe distinta
            Dim righeDistinta As New List(Of VELLANIA.Ring.BO.DistintaPagamentoMassivoRata)
            For i As Integer = 0 To dt.Rows.Count - 1
                If (dt.GetValue(UID_ColSel, i).ToString = "Y") Then
                    Dim rataDto As DtoPagamentoMassivoUscita = GetDtoByRowIndex(i)
                    Dim rataDistinta As VELLANIA.Ring.BO.DistintaPagamentoMassivoRata = BuildRataDistintaFromDtoPagamento(rataDto)
                    rataDistinta.IdDistinta = idDistinta
                    righeDistinta.Add(rataDistinta)
                End If
            Next

            'aggiunge le rate
            For Each rd In righeDistinta
                DAL.DistintaPagamentoMassivoDM.AggiungiRata(rd)
            Next

            AssegnaDistinta(idDistinta)

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the id into the batch column of every checked row; "" clears it. The batch-rate id
    ''' column is left unchanged.
    ''' </summary>
    Private Sub AssegnaDistinta(idDistinta As String)
        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
        For i As Integer = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                dt.SetValue(UID_ColDistinta, i, idDistinta)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the batch column on every row, checked or not, whose batch is among the deleted ones.
    ''' </summary>
    Private Sub SbiancaDistinta(distinte As List(Of DistintaPagamentoMassivo))
        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
        For i As Integer = 0 To dt.Rows.Count - 1

            Dim idDistinta As String = dt.GetValue(UID_ColDistinta, i).ToString

            If idDistinta <> "" Then
                If distinte.Where(Function(d As DistintaPagamentoMassivo) d.Id = idDistinta).Count > 0 Then
                    dt.SetValue(UID_ColDistinta, i, "")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the checked rows from their batches inside one transaction, with one service call
    ''' per batch. Example: checked rows (D1, r1), (D1, r2) and (D2, r5) give one call for D1 with
    ''' r1 and r2 and one for D2 with r5.
    ''' </summary>
    Private Sub RimuoviRateDistinta()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        If Not ControllaDatiEliminaRimuovi() Then Return

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable

        If sboApp.MessageBox("Confermi la rimozione delle rate selezionate dalla distinta?", 1, "Si", "No") <> 1 Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        Try
            Form.Freeze(True)

            'crea un elenco di coppie distinta/idrata da eliminare
            Dim righe As List(Of (IdDistinta As String, IdRataDistinta As String)) = New List(Of (String, String))
            Dim idDistinta As String
            For i As Integer = 0 To dt.Rows.Count - 1
                If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                    idDistinta = dt.GetValue(UID_ColDistinta, i).ToString
                    ' Checked rows without a batch are skipped, so they take no part in the
                    ' removal.
                    If Not String.IsNullOrWhiteSpace(idDistinta) Then
                        righe.Add((idDistinta, dt.GetValue(UID_ColIdRataDistinta, i).ToString))
                    End If
                End If
            Next

            If righe.Any Then

                Company.StartTransaction()

                'raggruppamento per distinta
                Dim groupedByDistinta = From Rata In righe
                                        Group Rata.IdRataDistinta By CodDistinta = Rata.IdDistinta Into RateDistinta = Group

                For Each s In groupedByDistinta
                    ServiziDistintaPagamentoMassivo.RimuoviRateDaDistinta(s.CodDistinta, s.RateDistinta.ToArray)
                Next

                If Company.InTransaction Then Company.EndTransaction(BoWfTransOpt.wf_Commit)

                ' Runs after the commit and clears the batch column of every checked row.
                AssegnaDistinta("")

                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If

        Catch exVal As ValidationException

            ' Both error paths roll back the open transaction; a validation error shows only its
            ' message, while any other error is also logged.
            If Company.InTransaction Then Company.EndTransaction(BoWfTransOpt.wf_RollBack)
            StatusBarMsg(exVal.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)

        Catch ex As Exception

            If Company.InTransaction Then Company.EndTransaction(BoWfTransOpt.wf_RollBack)

            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes each distinct batch found on the checked rows, then clears those batch ids from the
    ''' grid.
    ''' </summary>
    Private Sub EliminaDistinte()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        If Not ControllaDatiEliminaRimuovi() Then Return

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable

        If sboApp.MessageBox("Confermi l'eliminazione delle distinte selezionate?", 1, "Si", "No") <> 1 Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        Try
            Form.Freeze(True)

            'crea un elenco di distinte da eliminare
            Dim distinte As New List(Of DistintaPagamentoMassivo)
            Dim idDistinta As String
            Dim distinta As DistintaPagamentoMassivo
            For i As Integer = 0 To dt.Rows.Count - 1
                If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                    idDistinta = dt.GetValue(UID_ColDistinta, i)
                    If idDistinta <> "" Then
                        'la distinta è unica per le rate selezionate
                        If distinte.Where(Function(D As DistintaPagamentoMassivo) D.Id = idDistinta).Count = 0 Then
                            ' Each batch is read once, even when several checked rows share it.
                            distinta = DAL.DistintaPagamentoMassivoDM.GetByKey(idDistinta)
                            distinte.Add(distinta)
                        End If
                    End If
                End If
            Next

            If distinte.Count > 0 Then
                For Each D In distinte
                    DAL.DistintaPagamentoMassivoDM.Elimina(D)
                Next

                SbiancaDistinta(distinte)

                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Preconditions shared by removing and deleting. At least one row must be checked, at least
    ''' one checked row must be in a batch, and every checked batch row must have its batch-rate id.
    ''' No batch involved may be locked or closed.
    ''' </summary>
    Private Function ControllaDatiEliminaRimuovi() As Boolean
        Dim selezionata As Boolean
        Dim distintaAssegnata As Boolean

        Dim dt As SAPbouiCOM.DataTable = grdPagamenti.DataTable
        Dim ElencoDistinte As New Dictionary(Of String, Boolean)
        For i As Integer = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColSel, i).ToString = "Y" Then
                selezionata = True
                Dim idDistinta = dt.GetValue(UID_ColDistinta, i).ToString
                If idDistinta <> "" Then
                    distintaAssegnata = True
                    If Not ElencoDistinte.ContainsKey(idDistinta) Then
                        ElencoDistinte.Add(idDistinta, True) 'NB: il valore non interessa
                    End If

                    'distinta già creata: la colonna relativa alla rata "ID Rata Distinta" deve essere popolata
                    'altrimenti mostra l'avviso e non permette il prosieguo dell'operazione
                    If String.IsNullOrWhiteSpace(dt.GetValue(UID_ColIdRataDistinta, i)) Then
                        StatusBarMsg("Ricaricare i documenti prima di eseguire questa operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                        Return False
                    End If
                End If
            End If
        Next

        If Not selezionata Then
            StatusBarMsg("Nessuna rata selezionata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        If Not distintaAssegnata Then
            StatusBarMsg("Nessuna delle rate selezionate appartiene ad una distinta.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        'controlla che tutte le distinte non siano bloccate
        For Each idDistinta In ElencoDistinte.Keys
            ' Each distinct batch is read once from the dictionary keys.
            Dim distinta As DistintaPagamentoMassivo = DAL.DistintaPagamentoMassivoDM.GetByKey(idDistinta)
            If distinta.Bloccata Then
                StatusBarMsg($"Operazione impossibile: la distinta {idDistinta} è bloccata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                Return False
            End If

            If distinta.Chiusa Then
                StatusBarMsg($"Operazione impossibile: la distinta {idDistinta} è chiusa.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Needs at least one rate and all rates in a single batch; ControllaDati's other checks do not
    ''' apply here.
    ''' </summary>
    Private Function ControllaDatiSbloccaDistinta(rate As IList(Of DtoPagamentoMassivoUscita)) As Boolean
        'non ci sono rate associate
        If Not rate.Any Then
            StatusBarMsg("Impossibile individuare la distinta da sbloccare.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        If Not IsSingolaDistinta(rate) Then
            StatusBarMsg("L'operazione è supportata solo a fronte di una singola distinta.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Unlocks the batch of the checked rows that have an amount, as collected by CreateSaveList.
    ''' After the unlock the SEPA button is enabled again, reversing the state set when the batch
    ''' was locked.
    ''' </summary>
    Private Sub SbloccaDistinta()
        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long)

        Dim rate As IList(Of DtoPagamentoMassivoUscita) = CreateSaveList()

        If Not ControllaDatiSbloccaDistinta(rate) Then Exit Sub

        Dim idDistinta = rate.First.IdDistinta

        If sboApp.MessageBox($"Confermi lo sblocco della distinta {idDistinta} ?", 1, "Si", "No") <> 1 Then
            StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Return
        End If

        Try
            ServiziDistintaPagamentoMassivo.SbloccaDistinta(idDistinta)

            AbilitaBottoneCreaFileSEPA(True)

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
        Catch exVal As ValidationException
            StatusBarMsg(exVal.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the list of outgoing-payment batches, owned by this form; the chosen id arrives in
    ''' DistintaSelezionataHandler.
    ''' </summary>
    Private Sub RicercaDistinta()
        Dim frm As New frmElencoDistintePagMass(EnTipoPagamento.PagamentoMassivoUscita)
        frm.SetOwner(FormUniqueID)
        AddHandler frm.DistintaSelezionata, AddressOf DistintaSelezionataHandler
        frm.Show()
    End Sub

    ''' <summary>
    ''' Detaches itself and writes the chosen id into the batch filter. It does not reload; the load
    ''' button applies the filter.
    ''' </summary>
    Private Sub DistintaSelezionataHandler(sender As frmElencoDistintePagMass, idDistinta As String)
        RemoveHandler sender.DistintaSelezionata, AddressOf DistintaSelezionataHandler

        AddOn.SetUdsValue(Form, UID_txtDistinta, idDistinta)
    End Sub

End Class
