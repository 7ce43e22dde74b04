' Edits the fiscal-printing parameters (StampeFiscali, LiquidazioneIVA, RegistriIVA, Plafond,
' AlertPlafond, GiornaleBollato, MastriniContabili) on an SAP Business One form. The constructor
' lets the base class set up FormObject, then caches typed control handles, binds each control to
' a form data source, fills the combo boxes and copies the current Params values into the form
' through those data sources. UpdateParams runs the reverse path, reading every field back into
' Params. The browse buttons and the account chooser only write into form fields, so their choices
' reach Params only when UpdateParams is called.
Imports VELLANIA.Common
Imports VELLANIA.Common.SBOPlugins.Enumerations
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi
Imports SAPbouiCOM

''' <summary>
''' Parameter tab built on frmParametriSchedaBase, which supplies FormObject, Params and the
''' overridable event hooks used below.
''' </summary>
Friend NotInheritable Class frmParametriStampeFiscali
    Inherits frmParametriSchedaBase

    ''' <summary>
    ''' Item UIDs of the section-heading labels, used only by SetLabelsTextStyle; they must match
    ''' the items in the form layout resource.
    ''' </summary>
    Const UID_lblPeriodoInizio As String = "12"
    Const UID_lblStampa As String = "23"
    Const UID_lblLiquidazioneIVA As String = "13"
    Const UID_lblPnGirocontoIVA As String = "Item_1"
    Const UID_lblRegistriIVA As String = "39"
    Const UID_lblGiornaleBollato As String = "40"
    Const UID_lblMastriniContabili As String = "Item_3"
    Const UID_lblPlafond As String = "20"
    Const UID_lblAlertPlafond As String = "25"

    ''' <summary>
    ''' Item UIDs of the editable controls. Each one is also the key passed to AddOn.AddUDSAndBind,
    ''' SetUdsValue and GetUdsValue, so it identifies both the item and its bound value.
    ''' </summary>
    Const UID_cboPeriodo As String = "cboPeriodo"
    Const UID_txtAnno As String = "txtAnno"
    Const UID_cboModalita As String = "cboModalit"
    Const UID_txtPercInteressiTrimestre As String = "txtPercInT"
    Const UID_txtCreditoPrecedente As String = "txtCredPre"
    Const UID_txtUltimaPaginePrecedente As String = "txtUPagLiq"
    Const UID_txtReportRegistro As String = "txtRepoReg"
    Const UID_txtPlafondInizialeAnno As String = "txtPlafIni"
    Const UID_cmdBrowseRptRegistriIVA As String = "cmdRptRI"
    Const UID_chkAnteprimaDiStampaInPDF As String = "chkAntPDF"
    Const UID_txtAlertPlafondDataInizio As String = "txtAlPlDtI"
    Const UID_txtAlertPlafondDataFine As String = "txtAlPlDtF"
    Const UID_txtAlertPlafondPercSoglia As String = "txtAlPlPSo"
    Const UID_txtAlertPlafondImportoOrdiniFornitore As String = "txtAlPlIOf"
    Const UID_chkSoloCodiciIvaAttivi As String = "35"
    Const UID_chkSoloCodiciIvaConRegistrazioni As String = "36"
    Const UID_chkSoloSerieDefiniteNeiRegistriIva As String = "37"
    Const UID_chkSuddividiRiepilogoPerRegistro As String = "38"
    Const UID_chkGioBolStampaNumeroTransazione As String = "41"
    Const UID_cboTipoData As String = "cboTipData"
    Const UID_txtReportGiornaleBollato As String = "txtRepoGB"
    Const UID_txtReportMastriniContabili As String = "txtRepoMC"
    Const UID_cmdBrowseRptGiornaleBollato As String = "cmdRptGB"
    Const UID_cmdBrowseRptMastriniContabili As String = "cmdRptMC"
    Const UID_txtContoSaldoPnGiroConto As String = "txtConSal"
    Const UID_chkSuddividiContoSaldoPnGiroConto As String = "chkSCoSal"
    ''' <summary>
    ''' Choose-from-list UID attached to the account field in SetPickers and matched again in
    ''' OnAfterChooseFromList.
    ''' </summary>
    Const UID_CflContoSaldoPnGiroConto As String = "CFL_ContoSaldoPnGiroConto"

    ''' <summary>
    ''' Typed handles filled by SetControls; UpdateParams reads the checkboxes, the year and the
    ''' alert dates through these handles rather than through the data sources.
    ''' </summary>
    Private cboPeriodo As ComboBox
    Private txtAnno As EditText
    Private cboModalita As ComboBox
    Private txtPercInteressiTrimestre As EditText
    Private txtCreditoPrecedente As EditText
    Private txtUltimaPaginePrecedente As EditText
    Private txtReportRegistro As EditText
    Private txtPlafondInizialeAnno As EditText
    Private chkAnteprimaDiStampaInPDF As CheckBox
    Private txtAlertPlafondDataInizio As EditText
    Private txtAlertPlafondDataFine As EditText
    Private txtAlertPlafondPercSoglia As EditText
    Private txtAlertPlafondImportoOrdiniFornitore As EditText
    Private chkSoloCodiciIvaAttivi As CheckBox
    Private chkSoloCodiciIvaConRegistrazioni As CheckBox
    Private chkSoloSerieDefiniteNeiRegistriIva As CheckBox
    Private chkSuddividiRiepilogoPerRegistro As CheckBox
    Private chkGioBolStampaNumeroTransazione As CheckBox
    Private cboTipoData As ComboBox
    Private txtReportGiornaleBollato As EditText
    Private txtReportMastriniContabili As EditText
    Private txtContoSaldoPnGiroConto As EditText
    Private chkSuddividiContoSaldoPnGiroConto As CheckBox

    ''' <summary>
    ''' Params must be accepted by the base constructor before SetForm runs, because SetForm uses
    ''' FormObject and passes Params to SetData.
    ''' </summary>
    Public Sub New(params As Parametri)
        MyBase.New(params)

        SetForm()
    End Sub

    ''' <summary>
    ''' Form type is a fixed prefix joined to "_ParametriStampeFiscali" by String.Format.
    ''' </summary>
    Protected Overrides ReadOnly Property FORM_TYPE() As String
        Get
            Return String.Format("{0}_ParametriStampeFiscali", "BRABENEX")
        End Get
    End Property

    ''' <summary>
    ''' Form layout XML taken from the project resources; the UID constants above refer to items
    ''' defined there.
    ''' </summary>
    Protected Overrides ReadOnly Property XmlData() As String
        Get
            Return My.Resources.ParametriStampeFiscali
        End Get
    End Property

    ''' <summary>
    ''' The order matters: controls are looked up first, data sources must be bound before SetData
    ''' writes to them, and the combos must hold their valid values before SetData selects a code in
    ''' them.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetLabelsTextStyle()
        SetUDSAndBind()
        SetPickers()
        LoadCombo()
        SetData(Params)
    End Sub

    ''' <summary>
    ''' Each lookup casts the item's Specific object to the control type the layout is expected to
    ''' hold; a UID missing from the layout or a different item type makes the cast or lookup fail
    ''' while the form is being built.
    ''' </summary>
    Private Sub SetControls()
        With FormObject
            Me.cboPeriodo = CType(.Items.Item(UID_cboPeriodo).Specific, ComboBox)
            Me.txtAnno = CType(.Items.Item(UID_txtAnno).Specific, EditText)
            Me.cboModalita = CType(.Items.Item(UID_cboModalita).Specific, ComboBox)
            Me.txtPercInteressiTrimestre = CType(.Items.Item(UID_txtPercInteressiTrimestre).Specific, EditText)
            Me.txtCreditoPrecedente = CType(.Items.Item(UID_txtCreditoPrecedente).Specific, EditText)
            Me.txtUltimaPaginePrecedente = CType(.Items.Item(UID_txtUltimaPaginePrecedente).Specific, EditText)
            Me.txtReportRegistro = CType(.Items.Item(UID_txtReportRegistro).Specific, EditText)
            Me.txtPlafondInizialeAnno = CType(.Items.Item(UID_txtPlafondInizialeAnno).Specific, EditText)
            Me.chkAnteprimaDiStampaInPDF = CType(.Items.Item(UID_chkAnteprimaDiStampaInPDF).Specific, CheckBox)
            Me.txtAlertPlafondDataInizio = CType(.Items.Item(UID_txtAlertPlafondDataInizio).Specific, EditText)
            Me.txtAlertPlafondDataFine = CType(.Items.Item(UID_txtAlertPlafondDataFine).Specific, EditText)
            Me.txtAlertPlafondPercSoglia = CType(.Items.Item(UID_txtAlertPlafondPercSoglia).Specific, EditText)
            Me.txtAlertPlafondImportoOrdiniFornitore = CType(.Items.Item(UID_txtAlertPlafondImportoOrdiniFornitore).Specific, EditText)
            Me.chkSoloCodiciIvaAttivi = CType(.Items.Item(UID_chkSoloCodiciIvaAttivi).Specific, CheckBox)
            Me.chkSoloCodiciIvaConRegistrazioni = CType(.Items.Item(UID_chkSoloCodiciIvaConRegistrazioni).Specific, CheckBox)
            Me.chkSoloSerieDefiniteNeiRegistriIva = CType(.Items.Item(UID_chkSoloSerieDefiniteNeiRegistriIva).Specific, CheckBox)
            Me.chkSuddividiRiepilogoPerRegistro = CType(.Items.Item(UID_chkSuddividiRiepilogoPerRegistro).Specific, CheckBox)
            Me.chkGioBolStampaNumeroTransazione = CType(.Items.Item(UID_chkGioBolStampaNumeroTransazione).Specific, CheckBox)
            Me.cboTipoData = CType(.Items.Item(UID_cboTipoData).Specific, ComboBox)
            Me.txtReportGiornaleBollato = CType(.Items.Item(UID_txtReportGiornaleBollato).Specific, EditText)
            Me.txtReportMastriniContabili = CType(.Items.Item(UID_txtReportMastriniContabili).Specific, EditText)
            Me.txtContoSaldoPnGiroConto = CType(.Items.Item(UID_txtContoSaldoPnGiroConto).Specific, EditText)
            Me.chkSuddividiContoSaldoPnGiroConto = CType(.Items.Item(UID_chkSuddividiContoSaldoPnGiroConto).Specific, CheckBox)
        End With
    End Sub

    ''' <summary>
    ''' Gives every section-heading label the same TextStyle value.
    ''' </summary>
    Private Sub SetLabelsTextStyle()
        With FormObject.Items
            .Item(UID_lblPeriodoInizio).TextStyle = 4
            .Item(UID_lblStampa).TextStyle = 4
            .Item(UID_lblLiquidazioneIVA).TextStyle = 4
            .Item(UID_lblPnGirocontoIVA).TextStyle = 4
            .Item(UID_lblRegistriIVA).TextStyle = 4
            .Item(UID_lblGiornaleBollato).TextStyle = 4
            .Item(UID_lblMastriniContabili).TextStyle = 4
            .Item(UID_lblPlafond).TextStyle = 4
            .Item(UID_lblAlertPlafond).TextStyle = 4
        End With
    End Sub

    ''' <summary>
    ''' Binds each control to its own data source, named UDS_1 to UDS_23 in the order of the calls.
    ''' Checkboxes use short text with the extra argument 1, matching the "Y"/"N" values SetData
    ''' writes; dates, percentages, sums and numbers use the matching BoDataType.
    ''' </summary>
    Private Sub SetUDSAndBind()
        Dim oForm As SAPbouiCOM.Form = FormObject

        AddOn.AddUDSAndBind(oForm, UID_cboPeriodo, "UDS_1", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(oForm, UID_txtAnno, "UDS_2", BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(oForm, UID_cboModalita, "UDS_3", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(oForm, UID_txtPercInteressiTrimestre, "UDS_4", BoDataType.dt_PERCENT)
        AddOn.AddUDSAndBind(oForm, UID_txtCreditoPrecedente, "UDS_5", BoDataType.dt_SUM)
        AddOn.AddUDSAndBind(oForm, UID_txtUltimaPaginePrecedente, "UDS_6", BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(oForm, UID_txtReportRegistro, "UDS_7", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(oForm, UID_txtPlafondInizialeAnno, "UDS_8", BoDataType.dt_SUM)

        AddOn.AddUDSAndBind(oForm, UID_chkAnteprimaDiStampaInPDF, "UDS_9", BoDataType.dt_SHORT_TEXT, 1)

        AddOn.AddUDSAndBind(oForm, UID_txtAlertPlafondDataInizio, "UDS_10", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_txtAlertPlafondDataFine, "UDS_11", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_txtAlertPlafondPercSoglia, "UDS_12", BoDataType.dt_PERCENT)
        AddOn.AddUDSAndBind(oForm, UID_txtAlertPlafondImportoOrdiniFornitore, "UDS_13", BoDataType.dt_SUM)

        AddOn.AddUDSAndBind(oForm, UID_chkSoloCodiciIvaAttivi, "UDS_14", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkSoloCodiciIvaConRegistrazioni, "UDS_15", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkSoloSerieDefiniteNeiRegistriIva, "UDS_16", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkSuddividiRiepilogoPerRegistro, "UDS_17", BoDataType.dt_SHORT_TEXT, 1)

        AddOn.AddUDSAndBind(oForm, UID_chkGioBolStampaNumeroTransazione, "UDS_18", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_cboTipoData, "UDS_19", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(oForm, UID_txtReportGiornaleBollato, "UDS_20", BoDataType.dt_SHORT_TEXT)

        AddOn.AddUDSAndBind(oForm, UID_txtReportMastriniContabili, "UDS_21", BoDataType.dt_SHORT_TEXT)

        ' The account code binding alone passes 15 as the extra argument, and it receives AcctCode
        ' values from the chooser.
        AddOn.AddUDSAndBind(oForm, UID_txtContoSaldoPnGiroConto, "UDS_22", BoDataType.dt_SHORT_TEXT, 15)
        AddOn.AddUDSAndBind(oForm, UID_chkSuddividiContoSaldoPnGiroConto, "UDS_23", BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    ''' <summary>
    ''' Links the account field to its choose-from-list and makes the list return the AcctCode
    ''' column.
    ''' </summary>
    Private Sub SetPickers()
        txtContoSaldoPnGiroConto.ChooseFromListUID = UID_CflContoSaldoPnGiroConto
        txtContoSaldoPnGiroConto.ChooseFromListAlias = "AcctCode"
    End Sub

    ''' <summary>
    ''' Periods are asked for both monthly and quarterly modes, so cboPeriodo lists the codes of
    ''' both; the leading blank entry lets an unset PeriodoInizio be shown and kept.
    ''' </summary>
    Private Sub LoadCombo()
        Dim periodiIva = ServiziStampeFiscali.GetPeriodi({EnumModalitaIVA.Mensile, EnumModalitaIVA.Trimestrale})

        cboPeriodo.ValidValues.Add("", "")

        For Each periodo As PeriodoIva In periodiIva
            cboPeriodo.ValidValues.Add(periodo.CodPeriodo, periodo.DesPeriodo)
        Next

        ' The blank entry pairs with the Case "" in UpdateParams, which stores 0 as Modalita.
        cboModalita.ValidValues.Add("", "")
        cboModalita.ValidValues.Add("M", "Mensile")
        cboModalita.ValidValues.Add("T", "Trimestrale")

        ' cboTipoData has no blank entry, and CodiceToTipoData has no case for an empty code.
        cboTipoData.ValidValues.Add("U", "Scelta utente")
        cboTipoData.ValidValues.Add("P", "Registrazione")
        ' "V" is offered only when ServiziStampeFiscali.SupportaDataAllocazioneIVA returns True,
        ' while TipoDataToCodice can still produce "V" from Params.
        If ServiziStampeFiscali.SupportaDataAllocazioneIVA() Then cboTipoData.ValidValues.Add("V", "Allocazione IVA")
    End Sub

    ''' <summary>
    ''' Handles the three browse buttons, each filling its own report path field. A blank or
    ''' whitespace result from Browse, as when the dialog returns no file name, leaves the current
    ''' path unchanged.
    ''' </summary>
    Protected Overrides Sub OnAfterItemPressed(ByRef pVal As ItemEvent)
        Select Case pVal.ItemUID
            Case UID_cmdBrowseRptRegistriIVA
                Dim filePath As String = Browse()

                If Not String.IsNullOrWhiteSpace(filePath) Then Me.txtReportRegistro.Value = filePath
            Case UID_cmdBrowseRptGiornaleBollato
                Dim filePath As String = Browse()

                If Not String.IsNullOrWhiteSpace(filePath) Then Me.txtReportGiornaleBollato.Value = filePath
            Case UID_cmdBrowseRptMastriniContabili
                Dim filePath As String = Browse()

                If Not String.IsNullOrWhiteSpace(filePath) Then Me.txtReportMastriniContabili.Value = filePath
        End Select
    End Sub

    ''' <summary>
    ''' The base handler runs first; this override then copies the chosen account code into the
    ''' form, and only after the action, not in the before-action pass.
    ''' </summary>
    Protected Overrides Sub OnAfterChooseFromList(ByRef pVal As ItemEvent)
        MyBase.OnAfterChooseFromList(pVal)

        Dim oCFLEvento As ChooseFromListEvent
        Dim oDataTable As DataTable

        oCFLEvento = CType(pVal, ChooseFromListEvent)

        If Not oCFLEvento.BeforeAction Then
            ' A Nothing SelectedObjects means nothing was picked, so the field keeps its value.
            If oCFLEvento.SelectedObjects Is Nothing Then
                Return
            End If

            oDataTable = oCFLEvento.SelectedObjects

            Select Case oCFLEvento.ChooseFromListUID
                Case UID_CflContoSaldoPnGiroConto
                    ' Only row 0 of the selection is used; the value goes through the data source
                    ' so UpdateParams reads it back with GetUdsValue.
                    AddOn.SetUdsValue(FormObject, UID_txtContoSaldoPnGiroConto, oDataTable.GetValue("AcctCode", 0).ToString)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows an open-file dialog limited to .rpt files and returns whatever FileName holds after
    ''' ShowDialog; callers treat a blank result as no choice.
    ''' </summary>
    Private Function Browse() As String
        Dim filePath As String = ""

        Using getFileName As New GetFileName(eFileDialog.fdOpen)
            getFileName.DefaultExt = "rpt"
            getFileName.Filter = "Crystal Reports (*.rpt)|*.rpt"
            getFileName.Title = "Indicare percorso e nome del report"
            getFileName.ShowDialog()

            filePath = getFileName.FileName
        End Using

        Return filePath
    End Function

    ''' <summary>
    ''' Copies Params into the form through the bound data sources. Booleans become "Y"/"N",
    ''' decimals go through AddOn.DecimalToUdsString, and enums become the single-letter combo
    ''' codes.
    ''' </summary>
    Private Sub SetData(p As Parametri)
        Dim oForm As SAPbouiCOM.Form = FormObject

        AddOn.SetUdsValue(oForm, UID_cboPeriodo, p.StampeFiscali.PeriodoInizio)
        AddOn.SetUdsValue(oForm, UID_txtAnno, p.StampeFiscali.AnnoInizio)

        AddOn.SetUdsValue(oForm, UID_chkAnteprimaDiStampaInPDF, IIf(p.StampeFiscali.AnteprimaDiStampaInPDF, "Y", "N"))

        ' Any Modalita other than Mensile or Trimestrale, including 0, is shown as the blank
        ' entry.
        Dim codiceModalitaLiquidazioneIva = ""
        Select Case p.LiquidazioneIVA.Modalita
            Case EnumModalitaIVA.Mensile : codiceModalitaLiquidazioneIva = "M"
            Case EnumModalitaIVA.Trimestrale : codiceModalitaLiquidazioneIva = "T"
            Case Else : ' Tutto ok così.
        End Select
        AddOn.SetUdsValue(oForm, UID_cboModalita, codiceModalitaLiquidazioneIva)
        AddOn.SetUdsValue(oForm, UID_txtPercInteressiTrimestre, AddOn.DecimalToUdsString(p.LiquidazioneIVA.PercentualeInteressiTrimestrale))
        AddOn.SetUdsValue(oForm, UID_txtCreditoPrecedente, AddOn.DecimalToUdsString(p.LiquidazioneIVA.CreditoAnnoPrecedente))
        AddOn.SetUdsValue(oForm, UID_txtUltimaPaginePrecedente, p.LiquidazioneIVA.UltimaPaginaPrecedente.ToString)

        AddOn.SetUdsValue(oForm, UID_txtReportRegistro, p.RegistriIVA.Report)

        AddOn.SetUdsValue(oForm, UID_txtPlafondInizialeAnno, AddOn.DecimalToUdsString(p.Plafond.PlafondIniziale))

        AddOn.SetUdsValue(oForm, UID_chkSoloCodiciIvaAttivi, IIf(p.LiquidazioneIVA.StampaSoloCodiciIvaAttivi, "Y", "N"))
        AddOn.SetUdsValue(oForm, UID_chkSoloCodiciIvaConRegistrazioni, IIf(p.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni, "Y", "N"))
        AddOn.SetUdsValue(oForm, UID_chkSoloSerieDefiniteNeiRegistriIva, IIf(p.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva, "Y", "N"))
        AddOn.SetUdsValue(oForm, UID_chkSuddividiRiepilogoPerRegistro, IIf(p.LiquidazioneIVA.SuddividiRiepilogoPerRegistro, "Y", "N"))

        ' A missing date is written as an empty string so the field shows blank; a present one is
        ' written as yyyyMMdd text.
        If p.AlertPlafond.DataInizio.HasValue Then
            AddOn.SetUdsValue(oForm, UID_txtAlertPlafondDataInizio, p.AlertPlafond.DataInizio.Value.ToString("yyyyMMdd"))
        Else
            AddOn.SetUdsValue(oForm, UID_txtAlertPlafondDataInizio, "")
        End If
        If p.AlertPlafond.DataFine.HasValue Then
            AddOn.SetUdsValue(oForm, UID_txtAlertPlafondDataFine, p.AlertPlafond.DataFine.Value.ToString("yyyyMMdd"))
        Else
            AddOn.SetUdsValue(oForm, UID_txtAlertPlafondDataFine, "")
        End If
        AddOn.SetUdsValue(oForm, UID_txtAlertPlafondPercSoglia, AddOn.DecimalToUdsString(p.AlertPlafond.PercentualeSoglia))
        AddOn.SetUdsValue(oForm, UID_txtAlertPlafondImportoOrdiniFornitore, AddOn.DecimalToUdsString(p.AlertPlafond.ImportoOrdiniFornitoreAperti))

        AddOn.SetUdsValue(oForm, UID_chkGioBolStampaNumeroTransazione, IIf(p.GiornaleBollato.StampaNumeroTransazione, "Y", "N"))
        ' Throws NotSupportedException when TipoData holds a value TipoDataToCodice does not map,
        ' which stops the form from being set up.
        AddOn.SetUdsValue(oForm, UID_cboTipoData, TipoDataToCodice(p.LiquidazioneIVA.TipoData))

        AddOn.SetUdsValue(oForm, UID_txtReportGiornaleBollato, p.GiornaleBollato.PercorsoCompletoFileReport)

        AddOn.SetUdsValue(oForm, UID_txtReportMastriniContabili, p.MastriniContabili.PercorsoCompletoFileReport)

        AddOn.SetUdsValue(oForm, UID_txtContoSaldoPnGiroConto, p.LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA)
        AddOn.SetUdsValue(oForm, UID_chkSuddividiContoSaldoPnGiroConto, If(p.LiquidazioneIVA.SuddividiContoSaldoPrimaNotaGirocontoIVA, "Y", "N"))
    End Sub

    ''' <summary>
    ''' Writes the form back into Params, the reverse of SetData. Checkbox flags come from .Checked,
    ''' the alert dates from the displayed .String, and the rest from the data sources.
    ''' </summary>
    Public Overrides Sub UpdateParams()
        Dim oForm As SAPbouiCOM.Form = FormObject

        With Params
            Dim codPeriodo As String = AddOn.GetUdsValue(oForm, UID_cboPeriodo)
            .StampeFiscali.PeriodoInizio = codPeriodo
            ' The year is read from the control's Value, not from its data source, and converted
            ' with CInt.
            .StampeFiscali.AnnoInizio = CInt(txtAnno.Value)

            .StampeFiscali.AnteprimaDiStampaInPDF = chkAnteprimaDiStampaInPDF.Checked

            Dim codiceModalita As String = AddOn.GetUdsValue(oForm, UID_cboModalita)
            ' Case Else leaves Modalita unchanged; the combo offers only "", "M" and "T", so it is
            ' reached only through codes outside those valid values.
            Select Case codiceModalita
                Case "" : .LiquidazioneIVA.Modalita = 0
                Case "M" : .LiquidazioneIVA.Modalita = EnumModalitaIVA.Mensile
                Case "T" : .LiquidazioneIVA.Modalita = EnumModalitaIVA.Trimestrale
                Case Else
            End Select
            .LiquidazioneIVA.PercentualeInteressiTrimestrale = AddOn.UdsStringToDecimal(AddOn.GetUdsValue(oForm, UID_txtPercInteressiTrimestre))
            .LiquidazioneIVA.CreditoAnnoPrecedente = AddOn.UdsStringToDecimal(AddOn.GetUdsValue(oForm, UID_txtCreditoPrecedente))
            ' CInt needs the page field to hold a number; SetData always writes one through
            ' ToString.
            .LiquidazioneIVA.UltimaPaginaPrecedente = CInt(AddOn.GetUdsValue(oForm, UID_txtUltimaPaginePrecedente))

            .RegistriIVA.Report = AddOn.GetUdsValue(oForm, UID_txtReportRegistro)

            .LiquidazioneIVA.StampaSoloCodiciIvaAttivi = chkSoloCodiciIvaAttivi.Checked
            .LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni = chkSoloCodiciIvaConRegistrazioni.Checked
            .LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva = chkSoloSerieDefiniteNeiRegistriIva.Checked
            .LiquidazioneIVA.SuddividiRiepilogoPerRegistro = chkSuddividiRiepilogoPerRegistro.Checked

            .Plafond.PlafondIniziale = AddOn.UdsStringToDecimal(AddOn.GetUdsValue(oForm, UID_txtPlafondInizialeAnno))

            ' An empty display string clears the date to Nothing; otherwise AddOn.StringToDate
            ' parses the shown text.
            If txtAlertPlafondDataInizio.String = "" Then
                .AlertPlafond.DataInizio = Nothing
            Else
                .AlertPlafond.DataInizio = AddOn.StringToDate(txtAlertPlafondDataInizio.String)
            End If
            If txtAlertPlafondDataFine.String = "" Then
                .AlertPlafond.DataFine = Nothing
            Else
                .AlertPlafond.DataFine = AddOn.StringToDate(txtAlertPlafondDataFine.String)
            End If
            ' PercentualeSoglia is kept as a whole number. VB's CInt rounds halves to even, so
            ' 12.5 becomes 12 and 13.5 becomes 14.
            .AlertPlafond.PercentualeSoglia = CInt(AddOn.UdsStringToDecimal(AddOn.GetUdsValue(oForm, UID_txtAlertPlafondPercSoglia)))
            .AlertPlafond.ImportoOrdiniFornitoreAperti = AddOn.UdsStringToDecimal(AddOn.GetUdsValue(oForm, UID_txtAlertPlafondImportoOrdiniFornitore))

            .GiornaleBollato.StampaNumeroTransazione = chkGioBolStampaNumeroTransazione.Checked
            ' Throws NotSupportedException if the combo holds a code CodiceToTipoData does not
            ' map.
            .LiquidazioneIVA.TipoData = CodiceToTipoData(AddOn.GetUdsValue(oForm, UID_cboTipoData))

            .GiornaleBollato.PercorsoCompletoFileReport = AddOn.GetUdsValue(oForm, UID_txtReportGiornaleBollato)

            .MastriniContabili.PercorsoCompletoFileReport = AddOn.GetUdsValue(oForm, UID_txtReportMastriniContabili)

            .LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA = AddOn.GetUdsValue(oForm, UID_txtContoSaldoPnGiroConto)
            .LiquidazioneIVA.SuddividiContoSaldoPrimaNotaGirocontoIVA = chkSuddividiContoSaldoPnGiroConto.Checked
        End With
    End Sub

    ''' <summary>
    ''' Maps TipoData to the cboTipoData code. It is the inverse of CodiceToTipoData, so a value
    ''' written by SetData and read back by UpdateParams comes back unchanged. For example,
    ''' DataRegistrazione becomes "P", and "P" becomes DataRegistrazione again.
    ''' </summary>
    Private Function TipoDataToCodice(value As Parametri.ParametriLiquidazioneIVA.EnumTipoData) As String
        Select Case value
            Case Parametri.ParametriLiquidazioneIVA.EnumTipoData.Utente : Return "U"
            Case Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataRegistrazione : Return "P"
            Case Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataAllocazioneIva : Return "V"
            Case Else : Throw New NotSupportedException(String.Format("{0} non supportato.", value))
        End Select
    End Function

    ''' <summary>
    ''' Maps a combo code back to EnumTipoData. Matching is exact and case-sensitive, so "p" or ""
    ''' throws NotSupportedException with the code in the message.
    ''' </summary>
    Private Function CodiceToTipoData(value As String) As Parametri.ParametriLiquidazioneIVA.EnumTipoData
        Select Case value
            Case "U" : Return Parametri.ParametriLiquidazioneIVA.EnumTipoData.Utente
            Case "P" : Return Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataRegistrazione
            Case "V" : Return Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataAllocazioneIva
            Case Else : Throw New NotSupportedException(String.Format("{0} non supportato.", value))
        End Select
    End Function

End Class
