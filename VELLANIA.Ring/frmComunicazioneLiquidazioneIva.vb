' Lets the user pick a year and a period, computes the IVA settlement modules for them, shows one
' module per grid row, lets some cells be edited and recomputed, and writes the communication to
' an XML file. The constructor builds the form from an embedded XML resource, and SetForm then
' caches controls, binds user data sources, registers the event filter and handlers, fills combos
' and reads header data from the company admin info. Picking a year or period runs SetData, which
' stores the modules in PeriodiElaborati and fills the grid. Grid edits go through FormToEntity
' back into those same objects, and CaricaGriglia repaints them. The create-file button also calls
' FormToEntity and passes PeriodiElaborati with the header fields to CreaFileXml, so both paths
' need SetData to have run first.
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common

Partial Public Class frmComunicazioneLiquidazioneIva

    ''' <summary>
    ''' Used as the form type at creation, as the key for registering and removing the event filter,
    ''' and in the load error message.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_COMUNICAZIONE_LIQUIDAZIONE_IVA

    ''' <summary>
    ''' Item UIDs must match the items in the form XML resource, because SetControls looks each one
    ''' up by these strings.
    ''' </summary>
    Private Const UID_fldModuli = "1000002"
    Private Const UID_fldFrontespizio = "11"

    Private Const UID_cboAnno = "8"
    Private Const UID_cboPeriodo = "9"

    Private Const UID_grdPeriodi = "grdPeriod"

    Private Const UID_txtCodiceFiscale = "34"
    Private Const UID_txtAnnoImposta = "14"
    Private Const UID_txtPartitaIVA = "35"
    Private Const UID_txtPartitaIvaControllante = "36"
    Private Const UID_txtUltimoMese = "37"
    Private Const UID_chkLiquidazioneGruppo = "23"

    Private Const UID_txtCodiceFiscaleDichiarante = "38"
    Private Const UID_cboCodiceCaricaDichiarante = "40"

    Private Const UID_txtCodiceFiscaleSocietaDichiarante = "39"
    Private Const UID_chkFirma = "27"

    Private Const UID_txtCodiceFiscaleIncaricato = "41"
    Private Const UID_cboImpegnoAllaPresentazione = "30"
    Private Const UID_txtDataImpegno = "42"
    Private Const UID_chkFirmaIncaricato = "33"

    Private Const UID_cmdCreaFile = "cmdCreaFil"

    ''' <summary>
    ''' Column UIDs of the grid DataTable: CaricaGriglia writes them and FormToEntity reads some
    ''' back, so renaming one means changing both sides and the XML resource.
    ''' </summary>
    Private Const UID_ColPeriodo = "CodPer"
    Private Const UID_ColNomePeriodo = "NomPer"

    Private Const UID_ColTipoData = "TipoData"

    ''' <summary>
    ''' FormToEntity reads back only the active/passive totals, the prior-year credit and the
    ''' advance method; the other amount columns are rewritten from the modules on every reload.
    ''' </summary>
    Private Const UID_ColTotaleOperazioniAttive = "VP2"
    Private Const UID_ColTotaleOperazioniPassive = "VP3"
    Private Const UID_ColIvaEsigibile = "VP4"
    Private Const UID_ColIvaDetratta = "VP5"
    Private Const UID_ColIvaDovuta = "VP6Deb"
    Private Const UID_ColIvaCredito = "VP6Cred"
    Private Const UID_ColDebitoPrecedente = "VP7"
    Private Const UID_ColCreditoPeriodoPrecedente = "VP8"
    Private Const UID_ColCreditoAnnoPrecedente = "VP9"
    Private Const UID_ColVersamentiAutoUE = "VP10"
    Private Const UID_ColCreditiImposta = "VP11"
    Private Const UID_ColInteressiDovuti = "VP12"
    Private Const UID_ColMetodoAcconto = "VP13Met"
    Private Const UID_ColAcconto = "VP13"
    Private Const UID_ColImportoDaVersare = "VP14Deb"
    Private Const UID_ColImportoACredito = "VP14Cred"

    ''' <summary>
    ''' Control references cached by SetControls; they are only valid once CreateForm has created
    ''' Form.
    ''' </summary>
    Private fldModuli As SAPbouiCOM.Folder
    Private fldFrontespizio As SAPbouiCOM.Folder

    Private cboAnno As SAPbouiCOM.ComboBox
    Private cboPeriodo As SAPbouiCOM.ComboBox
    
    Private grdPeriodi As SAPbouiCOM.Grid

    Private txtCodiceFiscale As SAPbouiCOM.EditText
    Private txtAnnoImposta As SAPbouiCOM.EditText
    Private txtPartitaIVA As SAPbouiCOM.EditText
    Private txtPartitaIvaControllante As SAPbouiCOM.EditText
    Private txtUltimoMese As SAPbouiCOM.EditText
    Private chkLiquidazioneGruppo As SAPbouiCOM.CheckBox

    Private txtCodiceFiscaleDichiarante As SAPbouiCOM.EditText
    Private cboCodiceCaricaDichiarante As SAPbouiCOM.ComboBox

    Private txtCodiceFiascaleSocieteDichiarante As SAPbouiCOM.EditText
    Private chkFirma As SAPbouiCOM.CheckBox

    Private txtCodiceFiscaleIncaricato As SAPbouiCOM.EditText
    Private cboImpegnoAllaPresentazione As SAPbouiCOM.ComboBox
    Private txtDataImpegno As SAPbouiCOM.EditText
    Private chkFirmaIncaricato As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' The item event handler compares pVal.FormUID with this value, so only events of this form
    ''' instance are handled.
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' Nothing until the first SetData. FormToEntity changes these objects in place, and
    ''' CreaFileXml receives the same list.
    ''' </summary>
    Private PeriodiElaborati As IList(Of ComunicazioneLiquidazioneIvaModulo)

    ''' <summary>
    ''' Setup runs inside Freeze(True)/Freeze(False) so the form does not repaint while controls and
    ''' data are prepared. If CreateForm fails, Form stays Nothing and Show does nothing.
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
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

            ' Every exception is logged; the message box is skipped only for a COMException whose
            ' ErrorCode is -10.
            If Not (TypeOf (ex) Is System.Runtime.InteropServices.COMException AndAlso CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim FormCreationParams As SAPbouiCOM.FormCreationParams

        FormCreationParams = CType(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)

        FormCreationParams.FormType = FORM_TYPE
        ' The layout and all item UIDs come from the embedded resource, passed through the
        ' font-size adaptation helper before the form is added.
        FormCreationParams.XmlData = VELLANIA.Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ComunicazioneLiquidazioneIva)
        ' Each instance gets its own UID, which the constructor then copies into FormUniqueID for
        ' event filtering.
        FormCreationParams.UniqueID = VELLANIA.Common.AddOn.GenerateFormUID

        Form = sboApp.Forms.AddEx(FormCreationParams)
    End Sub

    ''' <summary>
    ''' Centres and shows the form and opens the Moduli folder; it does nothing when construction
    ''' did not produce a form.
    ''' </summary>
    Public Sub Show()
        If Not Form Is Nothing Then
            VELLANIA.Common.UI.UiUtils.CentraForm(Form)

            Form.Visible = True
            fldModuli.Select()
        End If
    End Sub

#Region "Init Form"

    ''' <summary>
    ''' SetControls must run first because every later step uses the cached references. The user
    ''' data sources are bound before CaricaDatiFrontespizio writes the tax codes, so those values
    ''' go into the bound sources.
    ''' </summary>
    Private Sub SetForm()
        SetControls()

        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()

        LoadCombo()
        CaricaDatiFrontespizio()

        Form.Settings.Enabled = False

        SetColumns()
    End Sub

    Private Sub SetControls()
        fldModuli = CType(Form.Items.Item(UID_fldModuli).Specific, SAPbouiCOM.Folder)
        fldFrontespizio = CType(Form.Items.Item(UID_fldFrontespizio).Specific, SAPbouiCOM.Folder)
        cboAnno = CType(Form.Items.Item(UID_cboAnno).Specific, SAPbouiCOM.ComboBox)
        cboPeriodo = CType(Form.Items.Item(UID_cboPeriodo).Specific, SAPbouiCOM.ComboBox)

        grdPeriodi = CType(Form.Items.Item(UID_grdPeriodi).Specific, SAPbouiCOM.Grid)

        txtCodiceFiscale = CType(Form.Items.Item(UID_txtCodiceFiscale).Specific, SAPbouiCOM.EditText)
        txtAnnoImposta = CType(Form.Items.Item(UID_txtAnnoImposta).Specific, SAPbouiCOM.EditText)
        txtPartitaIVA = CType(Form.Items.Item(UID_txtPartitaIVA).Specific, SAPbouiCOM.EditText)
        txtPartitaIvaControllante = CType(Form.Items.Item(UID_txtPartitaIvaControllante).Specific, SAPbouiCOM.EditText)
        txtUltimoMese = CType(Form.Items.Item(UID_txtUltimoMese).Specific, SAPbouiCOM.EditText)
        chkLiquidazioneGruppo = CType(Form.Items.Item(UID_chkLiquidazioneGruppo).Specific, SAPbouiCOM.CheckBox)

        txtCodiceFiscaleDichiarante = CType(Form.Items.Item(UID_txtCodiceFiscaleDichiarante).Specific, SAPbouiCOM.EditText)
        cboCodiceCaricaDichiarante = CType(Form.Items.Item(UID_cboCodiceCaricaDichiarante).Specific, SAPbouiCOM.ComboBox)

        txtCodiceFiascaleSocieteDichiarante = CType(Form.Items.Item(UID_txtCodiceFiscaleSocietaDichiarante).Specific, SAPbouiCOM.EditText)
        chkFirma = CType(Form.Items.Item(UID_chkFirma).Specific, SAPbouiCOM.CheckBox)

        txtCodiceFiscaleIncaricato = CType(Form.Items.Item(UID_txtCodiceFiscaleIncaricato).Specific, SAPbouiCOM.EditText)
        cboImpegnoAllaPresentazione = CType(Form.Items.Item(UID_cboImpegnoAllaPresentazione).Specific, SAPbouiCOM.ComboBox)
        txtDataImpegno = CType(Form.Items.Item(UID_txtDataImpegno).Specific, SAPbouiCOM.EditText)
        chkFirmaIncaricato = CType(Form.Items.Item(UID_chkFirmaIncaricato).Specific, SAPbouiCOM.CheckBox)

        ' The prior-year credit column is made editable. The first two columns stay fixed while
        ' scrolling, and row headers are hidden by setting their width to zero.
        grdPeriodi.Columns.Item(UID_ColCreditoAnnoPrecedente).Editable = True
        grdPeriodi.CommonSetting.FixedColumnsCount = 2
        grdPeriodi.RowHeaders.Width = 0

        ' The interest column is shown, at width 225, only in Liquidazione mode. CaricaGriglia
        ' still fills it in every mode.
        If RingParams.LiquidazioneIVA.Modalita = EnumModalitaIVA.Liquidazione Then
            With grdPeriodi.Columns.Item(UID_ColInteressiDovuti)
                .Visible = True
                .Width = 225
            End With
        Else
            grdPeriodi.Columns.Item(UID_ColInteressiDovuti).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sizes limit input: year 4 characters, period code 3, last month 2, and each checkbox 1. The
    ''' tax year is numeric and the commitment date is a date, which is why the file step parses the
    ''' date's displayed string.
    ''' </summary>
    Private Sub SetUDSAndBind()
        AddOn.AddUDSAndBind(Form, UID_cboAnno, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 4)
        AddOn.AddUDSAndBind(Form, UID_cboPeriodo, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 3)

        AddOn.AddUDSAndBind(Form, UID_txtCodiceFiscale, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_txtAnnoImposta, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(Form, UID_txtPartitaIVA, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_txtPartitaIvaControllante, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_txtUltimoMese, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 2)
        AddOn.AddUDSAndBind(Form, UID_chkLiquidazioneGruppo, "UDS_9", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

        AddOn.AddUDSAndBind(Form, UID_txtCodiceFiscaleDichiarante, "UDS_10", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_cboCodiceCaricaDichiarante, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 2)

        AddOn.AddUDSAndBind(Form, UID_txtCodiceFiscaleSocietaDichiarante, "UDS_12", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_chkFirma, "UDS_13", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

        AddOn.AddUDSAndBind(Form, UID_txtCodiceFiscaleIncaricato, "UDS_14", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 32)
        AddOn.AddUDSAndBind(Form, UID_cboImpegnoAllaPresentazione, "UDS_15", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_txtDataImpegno, "UDS_16", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_chkFirmaIncaricato, "UDS_17", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    ''' <summary>
    ''' Registers every event type for this form type. RemoveFilters undoes this when the form
    ''' unloads.
    ''' </summary>
    Private Sub SetEventFilters()
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

#End Region

#Region "Caricamento Combo"

    ''' <summary>
    ''' In the year combo each year serves as both value and description. Period codes come from the
    ''' Liquidazione period list, and the selected codes are what SetData passes to Elabora.
    ''' </summary>
    Private Sub LoadCombo()
        Dim anni As IList(Of Integer)

        anni = ServiziStampeFiscali.GetAnniDichiarazione
        For Each p In anni
            cboAnno.ValidValues.Add(p, p)
        Next

        Dim periodi = ServiziStampeFiscali.GetPeriodi(EnumModalitaIVA.Liquidazione)
        For Each p In periodi
            cboPeriodo.ValidValues.Add(p.CodPeriodo, p.DesPeriodo)
        Next


        LoadComboCodiciCarica()
        LoadComboImpegnoAllaPresentazione()
        LoadComboMetodoAcconto()
    End Sub

    ''' <summary>
    ''' Value and description are the same code string; Manage_cmdCreaFile converts the selected
    ''' value to an Integer.
    ''' </summary>
    Private Sub LoadComboCodiciCarica()
        With cboCodiceCaricaDichiarante.ValidValues
            .Add("1", "1")
            .Add("2", "2")
            .Add("3", "3")
            .Add("4", "4")
            .Add("5", "5")
            .Add("6", "6")
            .Add("7", "7")
            .Add("8", "8")
            .Add("9", "9")
            .Add("11", "11")
            .Add("12", "12")
            .Add("13", "13")
            .Add("14", "14")
            .Add("15", "15")
        End With
    End Sub

    ''' <summary>
    ''' Only codes 1 and 2 are offered; the chosen code is converted to an Integer when the file is
    ''' created.
    ''' </summary>
    Private Sub LoadComboImpegnoAllaPresentazione()
        cboImpegnoAllaPresentazione.ValidValues.Add("1", "Comunicazione predisposta dal contribuente")
        cboImpegnoAllaPresentazione.ValidValues.Add("2", "Comunicazione predisposta da chi effettua l'invio")
    End Sub

    ''' <summary>
    ''' Combo column inside the grid: cells store the code but show the description. The empty entry
    ''' lets a row have no method, and FormToEntity turns a non-numeric code into Nothing.
    ''' </summary>
    Private Sub LoadComboMetodoAcconto()
        Dim combo As SAPbouiCOM.ComboBoxColumn

        combo = grdPeriodi.Columns.Item(UID_ColMetodoAcconto)
        combo.DisplayType = SAPbouiCOM.BoComboDisplayType.cdt_Description

        combo.ValidValues.Add("", "")
        combo.ValidValues.Add("1", "Storico")
        combo.ValidValues.Add("2", "Previsionale")
        combo.ValidValues.Add("3", "Analitico - Effettivo")
        combo.ValidValues.Add("4", "Soggetti operanti nei settori delle telecomunicazioni, somministrazione di acqua, energia elettrica, raccolta e smaltimento rifiuti, eccetera.")
    End Sub

    ''' <summary>
    ''' Reads the company's two tax identifiers from the admin info: FederalTaxID2 fills the codice
    ''' fiscale and FederalTaxID fills the partita IVA.
    ''' </summary>
    Private Sub CaricaDatiFrontespizio()
        Dim adminInfo As SAPbobsCOM.AdminInfo

        adminInfo = Company.GetCompanyService.GetAdminInfo

        txtCodiceFiscale.Value = adminInfo.FederalTaxID2
        txtPartitaIVA.Value = adminInfo.FederalTaxID

        ' When the partita IVA starts with the country prefix, its first two characters are
        ' removed.
        If txtPartitaIVA.Value.StartsWith(Servizi.Context.NazioneItalia) Then
            txtPartitaIVA.Value = txtPartitaIVA.Value.Substring(2)
        End If
    End Sub

#End Region

#Region "Gestione form"

    ''' <summary>
    ''' Requires both combos to have a selection; the caller checks this. It replaces
    ''' PeriodiElaborati completely, so earlier grid edits are discarded.
    ''' </summary>
    Private Sub SetData()
        PeriodiElaborati = ServiziComunicazioneLiquidazioneIva.Elabora(cboAnno.Selected.Value, cboPeriodo.Selected.Value)
        CaricaGriglia(PeriodiElaborati)
    End Sub

    ''' <summary>
    ''' Clears the table and adds dati.Count rows, then fills them by index so grid row i always
    ''' matches dati(i); an empty list leaves an empty grid. Code and name come from a period lookup
    ''' rather than from the module itself.
    ''' </summary>
    Private Sub CaricaGriglia(ByVal dati As IList(Of ComunicazioneLiquidazioneIvaModulo))
        Dim dt As SAPbouiCOM.DataTable
        Dim periodo As PeriodoIva

        dt = grdPeriodi.DataTable

        dt.Rows.Clear()
        dt.Rows.Add(dati.Count)

        For row = 0 To dati.Count - 1
            periodo = ServiziStampeFiscali.GetPeriodo(dati(row).CodicePeriodo)

            dt.SetValue(UID_ColPeriodo, row, periodo.CodPeriodo)
            dt.SetValue(UID_ColNomePeriodo, row, periodo.DesPeriodo)

            ' Only the two listed date types get a label; any other value leaves the cell at its
            ' default.
            Select Case dati(row).TipoData
                Case EnumTipoDataIVA.Registrazione
                    dt.SetValue(UID_ColTipoData, row, "Registrazione")
                Case EnumTipoDataIVA.Allocazione
                    dt.SetValue(UID_ColTipoData, row, "Allocazione IVA")
            End Select

            ' Decimal amounts are stored as Double in the DataTable; FormToEntity reads them back
            ' into Decimal variables.
            dt.SetValue(UID_ColTotaleOperazioniAttive, row, CDbl(dati(row).TotaleOperazioniAttive))
            dt.SetValue(UID_ColTotaleOperazioniPassive, row, CDbl(dati(row).TotaleOperazioniPassive))
            dt.SetValue(UID_ColIvaEsigibile, row, CDbl(dati(row).IvaEsigibile))
            dt.SetValue(UID_ColIvaDetratta, row, CDbl(dati(row).IvaDetratta))
            dt.SetValue(UID_ColIvaDovuta, row, CDbl(dati(row).IvaDovuta))
            dt.SetValue(UID_ColIvaCredito, row, CDbl(dati(row).IvaCredito))

            dt.SetValue(UID_ColDebitoPrecedente, row, CDbl(dati(row).DebitoPrecedente))
            dt.SetValue(UID_ColCreditoPeriodoPrecedente, row, CDbl(dati(row).CreditoPeriodoPrecedente))
            dt.SetValue(UID_ColCreditoAnnoPrecedente, row, CDbl(dati(row).CreditoAnnoPrecedente))

            dt.SetValue(UID_ColVersamentiAutoUE, row, CDbl(dati(row).VersamentiAutoUE))
            dt.SetValue(UID_ColCreditiImposta, row, CDbl(dati(row).CreditiImposta))

            dt.SetValue(UID_ColInteressiDovuti, row, CDbl(dati(row).InteressiDovuti))
            dt.SetValue(UID_ColAcconto, row, CDbl(dati(row).Acconto))
            dt.SetValue(UID_ColImportoDaVersare, row, CDbl(dati(row).ImportoDaVersare))
            dt.SetValue(UID_ColImportoACredito, row, CDbl(dati(row).ImportoACredito))
        Next


        dt = Nothing

        SetGriglia()
        FormattaGriglia()
    End Sub

    Private Sub SetGriglia()
    End Sub

    ''' <summary>
    ''' Acts only on after-action events of this instance. A changed value in the grid triggers a
    ''' recompute, and a year or period selection reloads the data. Unload removes the filter and
    ''' handlers so the instance stops receiving events.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdCreaFile
                                Manage_cmdCreaFile_Click()
                        End Select
                    Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                        If pVal.ItemUID = UID_grdPeriodi Then
                            If pVal.ItemChanged Then
                                RebindTotali()
                            End If
                        End If

                    Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                        Select Case pVal.ItemUID
                            Case UID_cboAnno, UID_cboPeriodo
                                Manage_ComboPeriodoSelect()
                        End Select
                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        SetColumns()
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()
                End Select
            End If
        End If
    End Sub

    Private Sub SetColumns()
    End Sub

    ''' <summary>
    ''' The grid is cleared and the button disabled before anything else, so a partial choice (for
    ''' example year only) leaves an empty grid and a disabled button. Validation errors only reach
    ''' the status bar; other errors are logged and shown in a message box. Finally unfreezes in
    ''' every case.
    ''' </summary>
    Private Sub Manage_ComboPeriodoSelect()
        grdPeriodi.DataTable.Rows.Clear()
        Form.Items.Item(UID_cmdCreaFile).Enabled = False

        Try
            If Not cboAnno.Selected Is Nothing AndAlso Not cboPeriodo.Selected Is Nothing Then
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Form.Freeze(True)

                SetData()
                AbilitaPulsanteCreaFile()

                ' The tax year follows the selected year and overwrites anything typed there.
                txtAnnoImposta.Value = cboAnno.Selected.Value

                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch valEx As ValidationException
            StatusBarMsg(valEx.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' The button is enabled only when the configured IVA mode is Allocazione; otherwise it stays
    ''' disabled after a reload.
    ''' </summary>
    Private Sub AbilitaPulsanteCreaFile()
        Form.Items.Item(UID_cmdCreaFile).Enabled = RingParams.LiquidazioneIVA.Modalita = EnumModalitaIVA.Allocazione
    End Sub

    Private Function ControllaDati() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Nothing happens when the chosen file name is blank. FormToEntity copies grid edits into
    ''' PeriodiElaborati before the XML is built. Optional values stay Nothing when the combo has no
    ''' selection, the month is not numeric or the date is empty.
    ''' </summary>
    Private Sub Manage_cmdCreaFile_Click()
        Dim fileName As String

        If ControllaDati() Then
            fileName = SceltaFile()

            If Not String.IsNullOrWhiteSpace(fileName) Then
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                Try
                    Dim codiceCaricaDichiarante As Nullable(Of Integer)
                    Dim ultimoMese As Nullable(Of Integer)
                    Dim impegnoAllaPresentazione As Nullable(Of Integer)
                    Dim dataImpegno As Nullable(Of Date)

                    FormToEntity()

                    If Not cboCodiceCaricaDichiarante.Selected Is Nothing Then
                        codiceCaricaDichiarante = cboCodiceCaricaDichiarante.Value
                    End If

                    ' IsNumeric guards the conversion: "12" becomes 12, while "" leaves ultimoMese
                    ' as Nothing.
                    If IsNumeric(txtUltimoMese.Value) Then
                        ultimoMese = CType(txtUltimoMese.Value, Integer)
                    End If

                    If Not cboImpegnoAllaPresentazione.Selected Is Nothing Then
                        impegnoAllaPresentazione = cboImpegnoAllaPresentazione.Value
                    End If

                    ' Uses the displayed text of the date field, parsed by StringToDate.
                    If Not String.IsNullOrWhiteSpace(txtDataImpegno.String) Then
                        dataImpegno = StringToDate(txtDataImpegno.String)
                    End If

                    ' Header fields are passed as raw strings and the checkboxes as Booleans,
                    ' along with the modules updated by FormToEntity.
                    ServiziComunicazioneLiquidazioneIva.CreaFileXml(fileName, PeriodiElaborati, _
                                                                    txtCodiceFiscaleDichiarante.Value, codiceCaricaDichiarante, _
                                                                    txtCodiceFiscale.Value, txtAnnoImposta.Value, _
                                                                    txtPartitaIVA.Value, txtPartitaIvaControllante.Value, _
                                                                    ultimoMese, chkLiquidazioneGruppo.Checked, _
                                                                    txtCodiceFiascaleSocieteDichiarante.Value, chkFirma.Checked, _
                                                                    txtCodiceFiscaleIncaricato.Value, impegnoAllaPresentazione, _
                                                                    dataImpegno, chkFirmaIncaricato.Checked)

                    StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                Catch ex As Exception
                    StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
                    sboApp.MessageBox(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a save dialog for .xml files, with overwrite confirmation and a default name built
    ''' from the codice fiscale, tax year and period code. It returns whatever FileName holds after
    ''' the dialog, and the caller treats a blank result as no file.
    ''' </summary>
    Private Function SceltaFile() As String
        Dim nomeFile As String = ""

        Using dlgSavingPath As New Common.GetFileName(Common.SBOPlugins.Enumerations.eFileDialog.SaveFile)
            dlgSavingPath.AddExtension = True
            dlgSavingPath.DefaultExt = "xml"
            dlgSavingPath.Filter = "XML files (*.xml)|*.xml"
            dlgSavingPath.OverwritePrompt = True
            dlgSavingPath.Title = "Indicare la cartella di salvataggio"

            dlgSavingPath.FileName = ServiziComunicazioneLiquidazioneIva.BuildFileName(txtCodiceFiscale.Value, txtAnnoImposta.Value, cboPeriodo.Value)

            dlgSavingPath.ShowDialog()

            nomeFile = dlgSavingPath.FileName
        End Using

        Return nomeFile
    End Function

    Private Sub FormattaGriglia()
    End Sub

    ''' <summary>
    ''' Walks the grid rows in order and finds each module by its period code; First throws if no
    ''' module has that code. It copies back the editable values and chains the periods: each
    ''' module's base for the previous-period credit is set from the ImportoACredito of the module
    ''' in the row above. For example, if row 0 holds ImportoACredito 150, row 1 gets a base of 150.
    ''' The first row's base is left unchanged, so row order matters.
    ''' </summary>
    Private Sub FormToEntity()
        Dim precedente As ComunicazioneLiquidazioneIvaModulo = Nothing
        Dim corrente As ComunicazioneLiquidazioneIvaModulo

        For row = 0 To grdPeriodi.DataTable.Rows.Count - 1
            Dim codicePeriodo As String
            Dim totaleOperazioniAttive As Decimal
            Dim totaleOperazioniPassive As Decimal
            Dim metodoAcconto As String
            Dim creditoAnnoPrecedente As Decimal

            codicePeriodo = grdPeriodi.DataTable.GetValue(UID_ColPeriodo, row)

            corrente = PeriodiElaborati.First(Function(p) p.CodicePeriodo = codicePeriodo)

            totaleOperazioniAttive = grdPeriodi.DataTable.GetValue(UID_ColTotaleOperazioniAttive, row)
            totaleOperazioniPassive = grdPeriodi.DataTable.GetValue(UID_ColTotaleOperazioniPassive, row)
            metodoAcconto = grdPeriodi.DataTable.GetValue(UID_ColMetodoAcconto, row)
            creditoAnnoPrecedente = grdPeriodi.DataTable.GetValue(UID_ColCreditoAnnoPrecedente, row)

            corrente.TotaleOperazioniAttive = totaleOperazioniAttive
            corrente.TotaleOperazioniPassive = totaleOperazioniPassive

            corrente.CreditoAnnoPrecedente = creditoAnnoPrecedente

            If Not precedente Is Nothing Then
                corrente.BaseCalcoloCreditoPeriodoPrecedente = precedente.ImportoACredito
            End If

            ' "" or any non-numeric code gives Nothing; "2" gives 2.
            If IsNumeric(metodoAcconto) Then
                corrente.MetodoAcconto = CType(metodoAcconto, Integer)
            Else
                corrente.MetodoAcconto = Nothing
            End If

            precedente = corrente
        Next
    End Sub

    ''' <summary>
    ''' Pushes grid edits into the modules and repaints the grid from them, so values that depend on
    ''' the edited cells are refreshed. The form is unfrozen before any exception is rethrown to the
    ''' event handler.
    ''' </summary>
    Private Sub RebindTotali()
        Try
            Form.Freeze(True)

            FormToEntity()
            CaricaGriglia(PeriodiElaborati)
        Catch ex As Exception
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

#End Region
End Class
