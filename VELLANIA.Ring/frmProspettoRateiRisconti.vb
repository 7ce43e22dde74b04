Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Utils

Partial Public Class frmProspettoRateiRisconti
    Private FORM_TYPE As String = FORM_TYPE_PROSPETTO_RATEI_RISCONTI

    ''' <summary>
    ''' Id item relativo a Data di calcolo (competenza) della Form
    ''' </summary>
    Private Const UID_txtDataCalcolo As String = "txtDatComp"
    ''' <summary>
    ''' Id item relativo a Data (da) della Form
    ''' </summary>
    Private Const UID_txtDataDa As String = "txtDatRegD"
    ''' <summary>
    ''' Id item relativo a Data (a) della Form
    ''' </summary>
    Private Const UID_txtDataA As String = "txtDatRegA"
    ''' <summary>
    ''' Id item relativo a TipoRettifica RISCONTI della form
    ''' </summary>
    Private Const UID_optRisconti As String = "39"
    ''' <summary>
    ''' Id item relativo a TipoRettifica RATEI della form
    ''' </summary>
    Private Const UID_optRatei As String = "40"
    ''' <summary>
    ''' Id item relativo a IncludiDataCompetenzaNelFiltro della form
    ''' </summary>
    Private Const UID_chkIncludiDataCompetenzaNeiFiltri As String = "16"
    ''' <summary>
    ''' Id item relativo a cboTipoData della form
    ''' </summary>
    Private Const UID_cboTipoData As String = "txtTipoDat"
    ''' <summary>
    ''' Id item relativo a opzione TUTTI relativa al filtro DocumentiElaborati della form
    ''' </summary>
    Private Const UID_optVisualizzaTutti As String = "20"
    ''' <summary>
    ''' Id item relativo a opzione SOLO NON ELABORATI relativa al filtro DocumentiElaborati della form
    ''' </summary>
    Private Const UID_optSoloNonElaborati As String = "21"
    ''' <summary>
    ''' Id item relativo a opzione SOLO ELABORATI relativa al filtro DocumentiElaborati della form
    ''' </summary>
    Private Const UID_optSoloElaborati As String = "22"
    ''' <summary>
    ''' Id item relativo a TipoDocumento della Form
    ''' </summary>
    Private Const UID_cboTipoDocumento As String = "23"
    ''' <summary>
    ''' Id item relativo a Serie della Form
    ''' </summary>
    Private Const UID_cboSerie As String = "1000004"
    ''' <summary>
    ''' Id item relativo a Divisa della Form
    ''' </summary>
    Private Const UID_txtDivisa As String = "29"
    ''' <summary>
    ''' Id item relativo alla griglia dei documenti selezionati
    ''' </summary>
    Private Const UID_grdDocumenti As String = "grdDocs"
    ''' <summary>
    ''' Id item relativo al bottone Aggiorna lista documenti della form
    ''' </summary>
    Private Const UID_cmdOk As String = "cmdOk"
    ''' <summary>
    ''' Id item relativo al bottone Genera primanota della form
    ''' </summary>
    Private Const UID_cmdGeneraPN As String = "cmdGenera"
    ''' <summary>
    ''' Id item relativo al bottone Seleziona tutto della form
    ''' </summary>
    Private Const UID_cmdSelezionaTutto As String = "18"
    ''' <summary>
    ''' Id item relativo al bottone Deseleziona tutto della form
    ''' </summary>
    Private Const UID_cmdDeselezionaTutto As String = "1000003"

    ''' <summary>
    ''' Id Colonna relativa alla SELEZIONE nella griglia 
    ''' </summary>
    Private Const UID_ColSel As String = "Sel"
    ''' <summary>
    ''' Id Colonna relativa alla FILIALE nella griglia 
    ''' Attenzione: utilizzata solo nel caso di gestione delle Filiali attiva
    ''' </summary>
    Private Const UID_ColFiliale As String = "IdFili"
    ''' <summary>
    ''' Id Colonna relativa ai TIPO DEL DOCUMENTO REGISTRATO (RIGA) nella griglia 
    ''' </summary>
    Private Const UID_ColObjType As String = "ObjType"
    ''' <summary>
    ''' Id Colonna relativa al TIPO DI DOCUMENTO nella griglia 
    ''' </summary>
    Private Const UID_ColTipoDoc As String = "TipoDoc"
    ''' <summary>
    ''' Id Colonna relativa a NUMERO DOCUMENTO nella griglia 
    ''' </summary>
    Private Const UID_ColNumeroDoc As String = "NumeroDoc"
    ''' <summary>
    ''' Id Colonna relativa a DATA REGISTRAZIONE nella griglia 
    ''' </summary>
    Private Const UID_ColDataReg As String = "DataReg"
    ''' <summary>
    ''' Id Colonna relativa a DATA DOCUMENTO nella griglia 
    ''' </summary>
    Private Const UID_ColDataDoc As String = "DataDoc"
    ''' <summary>
    ''' Id Colonna relativa a DOCENTRY nella griglia 
    ''' </summary>
    Private Const UID_ColIdDoc As String = "IdDoc"
    ''' <summary>
    ''' Id Colonna relativa a NUMERO TRANSAZIONE nella griglia 
    ''' </summary>
    Private Const UID_ColNumTrans As String = "NumTrans"
    ''' <summary>
    ''' Id Colonna relativa a CARD CODE nella griglia 
    ''' </summary>
    Private Const UID_ColCodiceBP As String = "CardCode"
    ''' <summary>
    ''' Id Colonna relativa a CARD NAME nella griglia 
    ''' </summary>
    Private Const UID_ColRagioneSociale As String = "CardName"
    ''' <summary>
    ''' Id Colonna relativa a PROJECT nella griglia 
    ''' </summary>
    Private Const UID_ColCodiceProgetto As String = "Project"
    ''' <summary>
    ''' Id Colonna relativa a TIPO RIGA nella griglia 
    ''' </summary>
    Private Const UID_ColTipoRiga As String = "TipoRiga"
    ''' <summary>
    ''' Id Colonna relativa a ACCOUNT CODE nella griglia 
    ''' </summary>
    Private Const UID_ColCodArtCont As String = "CodArtCont"
    ''' <summary>
    ''' Id Colonna relativa a DESCRIPTION nella griglia 
    ''' </summary>
    Private Const UID_ColDesArtCont As String = "DesArtCont"
    ''' <summary>
    ''' Id Colonna relativa a NOTE nella griglia 
    ''' </summary>
    Private Const UID_ColNota As String = "Nota"
    ''' <summary>
    ''' Id Colonna relativa a SIGN nella griglia 
    ''' </summary>
    Private Const UID_ColDareAvere As String = "DareAvere"
    ''' <summary>
    ''' Id Colonna relativa a LINE TOTAL nella griglia 
    ''' </summary>
    Private Const UID_ColImportoRiga As String = "ImportoRig"
    ''' <summary>
    ''' Id Colonna relativa a DATA INIZIO COMPETENZA nella griglia 
    ''' </summary>
    Private Const UID_ColDataIni As String = "DataIni"
    ''' <summary>
    ''' Id Colonna relativa a DATA FINE COMPETENZA nella griglia 
    ''' </summary>
    Private Const UID_ColDataFin As String = "DataFin"
    ''' <summary>
    ''' Id Colonna relativa a GIORNI TOTALI nella griglia 
    ''' </summary>
    Private Const UID_ColGiorniTot As String = "GiorniTot"
    ''' <summary>
    ''' Id Colonna relativa a IMPORTO GIORNALIERO nella griglia 
    ''' </summary>
    Private Const UID_ColImportoGg As String = "ImportoGg"
    ''' <summary>
    ''' Id Colonna relativa a GIORNI 1 nella griglia 
    ''' </summary>
    Private Const UID_ColGiorni1 As String = "Giorni1"
    ''' <summary>
    ''' Id Colonna relativa a VALORE 1 nella griglia 
    ''' </summary>
    Private Const UID_ColValore1 As String = "Valore1"
    ''' <summary>
    ''' Id Colonna relativa a GIORNI 2 nella griglia 
    ''' </summary>
    Private Const UID_ColGiorni2 As String = "Giorni2"
    ''' <summary>
    ''' Id Colonna relativa a VALORE 2 nella griglia 
    ''' </summary>
    Private Const UID_ColValore2 As String = "Valore2"
    ''' <summary>
    ''' Id Colonna relativa a DTO
    ''' </summary>
    Private Const UID_ColIdDto As String = "IdDto"

    ''' <summary>
    ''' Id item relativo a Divisa delle Form in aparizione
    ''' </summary>
    Private Const UID_CflDivisa As String = "CFL_DIVISA"
    ''' <summary>
    ''' Item relativo a Data di calcolo della Form
    ''' </summary>
    Private txtDataCalcolo As SAPbouiCOM.EditText
    ''' <summary>
    ''' Item relativo a Data (da) della Form
    ''' </summary>
    Private txtDataDa As SAPbouiCOM.EditText
    ''' <summary>
    ''' Item relativo a Data (a) della Form
    ''' </summary>
    Private txtDataA As SAPbouiCOM.EditText
    ''' <summary>
    ''' Item relativo a grdDocumenti della Form
    ''' </summary>
    Private grdDocumenti As SAPbouiCOM.Grid
    ''' <summary>
    ''' Colonna DocEntry della Grid
    ''' </summary>
    Private ColDocEntry As SAPbouiCOM.EditTextColumn
    ''' <summary>
    ''' Colonna Filiale della Grid
    ''' </summary>
    Private ColFiliale As SAPbouiCOM.ComboBoxColumn
    ''' <summary>
    ''' Item relativo a TipoRettifica RISCONTI della form
    ''' </summary>
    Private optRisconti As SAPbouiCOM.OptionBtn
    ''' <summary>
    ''' Item relativo a TipoRettifica RATEI della form
    ''' </summary>
    Private optRatei As SAPbouiCOM.OptionBtn
    ''' <summary>
    ''' Item relativo a IncludiDataCompetenzaNelFiltro della form
    ''' </summary>
    Private chkIncludiDataCompetenzaNeiFiltri As SAPbouiCOM.CheckBox
    ''' <summary>
    ''' Item relativo a DocumentiElaborati (TUTTI) della form
    ''' </summary>
    Private optVisualizzaTutti As SAPbouiCOM.OptionBtn
    ''' <summary>
    ''' Item relativo a DocumentiElaborati (SOLO NON ELABORATI) della form
    ''' </summary>
    Private optSoloNonElaborati As SAPbouiCOM.OptionBtn
    ''' <summary>
    ''' Item relativo a DocumentiElaborati (SOLO ELABORATI) della form
    ''' </summary>
    Private optSoloElaborati As SAPbouiCOM.OptionBtn
    ''' <summary>
    ''' Item relativo a Tipo Documento della Form
    ''' </summary>
    Private cboTipoDocumento As SAPbouiCOM.ComboBox
    ''' <summary>
    ''' Item relativo a Serie della Form
    ''' </summary>
    Private cboSerie As SAPbouiCOM.ComboBox
    ''' <summary>
    ''' Item relativo a Divisa della Form
    ''' </summary>
    Private txtDivisa As SAPbouiCOM.EditText
    ''' <summary>
    ''' Item relativo al tipo di data utilizzatoin maschera
    ''' </summary>
    Private cboTipoData As SAPbouiCOM.ComboBox
    ''' <summary>
    ''' Form relativa all'oggetto
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' ID univoco della Form
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' Rateo attualmente caricato in maschera e calcolato sulla base dei filtri utente
    ''' </summary>
    Private _ListaRatei As IEnumerable(Of DtoProspettoRateo)

#Region "Create & Init Form"
    Public Sub New()
        Try
            CreateForm()
            Form.Freeze(True)
            ' The UID must be stored before SetForm attaches the handlers, because the item event
            ' handler ignores every event whose FormUID differs from it.
            FormUniqueID = Form.UniqueID
            SetForm()
            ' The combos must be filled before CaricaUltimiValoriUsati, which selects the saved
            ' tipo data by value.
            CaricaCombo()
            CaricaUltimiValoriUsati()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' The exception is always logged. The message box is skipped only for a COMException
            ' whose ErrorCode is -10.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim creationPackage As SAPbouiCOM.FormCreationParams
        creationPackage = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        'Carica il FormType
        creationPackage.FormType = FORM_TYPE
        creationPackage.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ProspettoRateiRisconti)
        'Genera un ID Univoco per la Form
        creationPackage.UniqueID = GenerateFormUID()
        Form = sboApp.Forms.AddEx(creationPackage)
    End Sub

    ''' <summary>
    ''' Visualizza la maschera
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Show()
        If Form IsNot Nothing Then Form.Visible = True
    End Sub

    Private Sub SetForm()
        ' SetControls must run before SetChooseFromLists and SetGrid, which use txtDivisa and
        ' ColFiliale assigned there.
        SetUDSAndBind() : SetControls() : SetEventFilters() : AddHandlers()
        SetChooseFromLists()
        Form.Settings.Enabled = False
        SetGrid() : SetColumns()
    End Sub

    Private Sub SetChooseFromLists()
        txtDivisa.ChooseFromListUID = UID_CflDivisa
        ' The CFL handler reads the chosen record through this alias, so changing it changes the
        ' value copied into Divisa.
        txtDivisa.ChooseFromListAlias = "CurrCode"
    End Sub

    ''' <summary>
    ''' Associa i controlli agli oggetti Form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetControls()
        txtDataCalcolo = Form.Items.Item(UID_txtDataCalcolo).Specific
        txtDataDa = Form.Items.Item(UID_txtDataDa).Specific
        txtDataA = Form.Items.Item(UID_txtDataA).Specific

        ' RISCONTI / RATEI
        optRisconti = Form.Items.Item(UID_optRisconti).Specific
        optRatei = Form.Items.Item(UID_optRatei).Specific

        ' FILTRI
        chkIncludiDataCompetenzaNeiFiltri = Form.Items.Item(UID_chkIncludiDataCompetenzaNeiFiltri).Specific
        cboTipoData = Form.Items.Item(UID_cboTipoData).Specific
        optVisualizzaTutti = Form.Items.Item(UID_optVisualizzaTutti).Specific
        optSoloNonElaborati = Form.Items.Item(UID_optSoloNonElaborati).Specific
        optSoloElaborati = Form.Items.Item(UID_optSoloElaborati).Specific
        cboTipoDocumento = Form.Items.Item(UID_cboTipoDocumento).Specific
        cboSerie = Form.Items.Item(UID_cboSerie).Specific
        txtDivisa = Form.Items.Item(UID_txtDivisa).Specific

        ' GRIGLIA DEI DOCUMENTI
        grdDocumenti = Form.Items.Item(UID_grdDocumenti).Specific
        ' The first two grid columns stay in place when scrolling horizontally.
        grdDocumenti.CommonSetting.FixedColumnsCount = 2

        ColDocEntry = grdDocumenti.Columns.Item(UID_ColIdDoc)
        ' Every link press overwrites this value with the row's ObjType.
        ColDocEntry.LinkedObjectType = UID_cmdSelezionaTutto
        ColDocEntry.TitleObject.Caption = ""

        ColFiliale = grdDocumenti.Columns.Item(UID_ColFiliale)

        'gruppi di connessione radio button
        optRisconti.GroupWith(UID_optRatei)
        optRisconti.Selected = True

        optVisualizzaTutti.GroupWith(UID_optSoloNonElaborati)
        optVisualizzaTutti.GroupWith(UID_optSoloElaborati)
        ' These are defaults. The processing-status choice is then replaced by
        ' CaricaUltimiValoriUsati.
        optVisualizzaTutti.Selected = True
    End Sub

    Private Sub SetUDSAndBind()
        ' ControllaDate reads the dates back through these data sources. The sizes cap the stored
        ' text: 1 for flags and tipo data, 10 for document type and series, 3 for the currency
        ' code.
        AddUDSAndBind(Form, UID_txtDataCalcolo, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_txtDataDa, "UDS_2", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_txtDataA, "UDS_3", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_optRisconti, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_optRatei, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkIncludiDataCompetenzaNeiFiltri, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_optVisualizzaTutti, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_optSoloNonElaborati, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_optSoloElaborati, "UDS_9", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_cboTipoDocumento, "UDS_10", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Form, UID_cboSerie, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Form, UID_txtDivisa, "UDS_12", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 3)
        AddUDSAndBind(Form, UID_cboTipoData, "UDS_13", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    ''' <summary>
    ''' Imposto i filtri sugli eventi della maschera
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetEventFilters()
        ' The filter covers every event type for this form type. It is removed again on
        ' et_FORM_UNLOAD.
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Rimuove i fitlri della maschera
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub
#End Region

#Region "Griglia dei documenti"
    Private Sub SetGrid()
        grdDocumenti.RowHeaders.Width = 0
        ' This pairs with CaricaComboFiliali, which loads branch values only under the same flag.
        ColFiliale.Visible = Context.B1Params.FilialiMultipleAttive
        ColFiliale.Editable = False
        ColFiliale.DisplayType = SAPbouiCOM.BoComboDisplayType.cdt_Description
    End Sub

    Private Sub SetColumns()
        ' This is called again on every et_FORM_RESIZE, so these widths are reapplied after each
        ' resize.
        grdDocumenti.Columns.Item(UID_ColSel).Width = 27
        grdDocumenti.Columns.Item(UID_ColIdDoc).Width = 16
    End Sub
#End Region

#Region "Popolamento campi maschera"
    ''' <summary>
    ''' Carica gli ultimi valori usati
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CaricaUltimiValoriUsati()
        chkIncludiDataCompetenzaNeiFiltri.Checked = My.Settings.RateiRisconti_IncludiDataCompetenzaNeiFiltri

        ' Only "N" and "E" are recognised. "T", an empty setting or any other value falls back to
        ' Tutti.
        Select Case My.Settings.RateiRisconti_DocumentiElaborati
            Case "N"
                optSoloNonElaborati.Selected = True
            Case "E"
                optSoloElaborati.Selected = True
            Case Else
                optVisualizzaTutti.Selected = True
        End Select

        ' This overrides the default "P" chosen in CaricaComboTipoData and expects one of the
        ' codes added there.
        cboTipoData.Select(My.Settings.RateiRisconti_TipoData, SAPbouiCOM.BoSearchKey.psk_ByValue)
    End Sub

    ''' <summary>
    ''' Carica i valori nelle combo della maschera
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CaricaCombo()
        CaricaComboTipoDocumento()
        CaricaComboFiltroSerie()
        CaricaComboTipoData()
        CaricaComboFiliali()
    End Sub

    Private Sub CaricaComboTipoDocumento()
        With cboTipoDocumento.ValidValues
            ' The blank entry means no document-type filter, since BuildQuery skips a blank value.
            .Add("", "")
            For Each tipo In EnumUtils.GetEnumsValuesAsEnumerable(Of DtoProspettoRateoQuery.EnTipoDocumento)
                If tipo <> DtoProspettoRateoQuery.EnTipoDocumento.Nothing Then
                    ' The string form of each enum value is the combo key. BuildQuery turns it
                    ' back into the enum with Enum.Parse, and CaricaComboFiltroSerie passes the
                    ' same string to LoadSeries as the document type.
                    .Add(CType(tipo, String), Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(CType(tipo, String)))
                End If
            Next
        End With
    End Sub

    Private Sub CaricaComboFiltroSerie()
        For Each tipo In EnumUtils.GetEnumsValuesAsEnumerable(Of DtoProspettoRateoQuery.EnTipoDocumento)
            If tipo <> DtoProspettoRateoQuery.EnTipoDocumento.Nothing Then
                ' Series of every document type go into one combo, so the list is not narrowed by
                ' the chosen document type.
                cboSerie.ValidValues.LoadSeries(CType(tipo, String), SAPbouiCOM.BoSeriesMode.sf_View)
            End If
        Next
        ' The blank entry, added last, means no series filter. Any other key is converted to an
        ' Integer in BuildQuery.
        cboSerie.ValidValues.Add("", "")
    End Sub

    Private Sub CaricaComboTipoData()
        cboTipoData.ValidValues.Add("P", "Registrazione")
        cboTipoData.ValidValues.Add("D", "Documento")
        cboTipoData.Select("P", SAPbouiCOM.BoSearchKey.psk_ByValue)
    End Sub

    ''' <summary>
    ''' Carica la lista delle filiali (solo se attive) dentro la colonna Filiale della griglia
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CaricaComboFiliali()
        ' When multiple branches are off, the column is hidden in SetGrid and gets no values.
        If Not Context.B1Params.FilialiMultipleAttive Then Exit Sub
        'Carica la lista delle filiali
        ColFiliale.ValidValues.Add(String.Empty, "")
        Dim rec As SAPbobsCOM.BusinessPlaces = ServiziBranches.GetAll
        ' The browser starts on the first record, so each record is read before MoveNext. With no
        ' branches the loop does not run.
        For i As Integer = 1 To rec.Browser.RecordCount
            ColFiliale.ValidValues.Add(rec.BPLID, rec.BPLName)
            rec.Browser.MoveNext()
        Next
    End Sub
#End Region

#Region "Gestione Maschera"
    Private Sub SetData()
        Form.Freeze(True)
        Try
            Dim DataCompetenza As Date = AddOn.StringToDate(txtDataCalcolo.String)

            Dim query As DtoProspettoRateoQuery = BuildQuery(DataCompetenza)
            ' The list is kept so GetDtoSelezionati can map ticked rows back to their DTOs. It is
            ' replaced on every load.
            _ListaRatei = ServiziRateiRisconti.GetProspetto(DataCompetenza, query)

            CaricaGriglia(_ListaRatei)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' The exception is rethrown after logging so Manage_cmdCaricaDocumenti_Click reports
            ' it. The Finally still unfreezes the form.
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    Private Function BuildQuery(dataCompetenza As Date) As DtoProspettoRateoQuery
        Dim RetVal As New DtoProspettoRateoQuery
        If chkIncludiDataCompetenzaNeiFiltri.Checked Then RetVal.IncludiDataCompetenzaNelFiltro = True

        RetVal.DataCompetenza = dataCompetenza
        RetVal.DataDa = AddOn.StringToDate(txtDataDa.String)
        RetVal.DataA = AddOn.StringToDate(txtDataA.String)

        ' ControllaDate rejects a missing tipo data before this runs. Any value other than "P" or
        ' "D" leaves TipoData at its default.
        Select Case cboTipoData.Value
            Case "P"
                RetVal.TipoData = DtoProspettoRateoQuery.EnTipoData.DataRegistrazione
            Case "D"
                RetVal.TipoData = DtoProspettoRateoQuery.EnTipoData.DataDocumento
        End Select

        ' Select Case True takes the first selected button, so at most one DocumentiElaborati
        ' value is set.
        Select Case True
            Case optVisualizzaTutti.Selected : RetVal.DocumentiElaborati = DtoProspettoRateoQuery.EnDocumentiElaborati.Tutti
            Case optSoloNonElaborati.Selected : RetVal.DocumentiElaborati = DtoProspettoRateoQuery.EnDocumentiElaborati.NonElaborati
            Case optSoloElaborati.Selected : RetVal.DocumentiElaborati = DtoProspettoRateoQuery.EnDocumentiElaborati.Elaborati
        End Select

        If optRisconti.Selected Then RetVal.TipoRettifica = DtoProspettoRateoQuery.EnTipoRettifica.Risconto
        ' Ratei is tested after Risconti, so it wins if both were selected.
        If optRatei.Selected Then RetVal.TipoRettifica = DtoProspettoRateoQuery.EnTipoRettifica.Rateo
        If Not String.IsNullOrWhiteSpace(cboTipoDocumento.Value) Then RetVal.TipoDocumento = [Enum].Parse(GetType(DtoProspettoRateoQuery.EnTipoDocumento), cboTipoDocumento.Value)
        If Not String.IsNullOrWhiteSpace(cboSerie.Value) Then RetVal.IdSerie = CType(cboSerie.Value, Integer?)
        If Not String.IsNullOrWhiteSpace(txtDivisa.Value) Then RetVal.CodiceDivisa = txtDivisa.Value

        Return RetVal
    End Function

    Private Sub CaricaGriglia(docs As IEnumerable(Of DtoProspettoRateo))
        Dim Table As New XmlStructure.B1DataTableStructure.DataTable
        Table.Uid = grdDocumenti.DataTable.UniqueID

        For Each dto In docs
            Dim r As New XmlStructure.B1DataTableStructure.Row
            ' Cancelled documents (Canceled = "C") show Valore1 and Valore2 with the opposite
            ' sign. ImportoRiga and ImportoGg keep their stored sign. Example: a Valore1 of 250.00
            ' on a cancelled row is shown as -250.00.
            Dim moltiplicatore As Integer
            If dto.Canceled = "C" Then
                moltiplicatore = -1
            Else
                moltiplicatore = +1
            End If

            ' Every load resets Sel to "N" and replaces the old rows, so ticked rows never survive
            ' a reload.
            r.AddCell(UID_ColSel, "N")
            If dto.IdFiliale.HasValue Then r.AddCell(UID_ColFiliale, dto.IdFiliale)
            r.AddCell(UID_ColObjType, dto.ObjType)
            r.AddCell(UID_ColIdDoc, dto.IdDocumento)
            r.AddCell(UID_ColTipoDoc, dto.TipoDoc)
            r.AddCell(UID_ColNumeroDoc, dto.NumeroDoc)
            r.AddCell(UID_ColDataReg, dto.DataRegDoc)
            r.AddCell(UID_ColDataDoc, dto.DataDoc)
            r.AddCell(UID_ColNumTrans, dto.NumeroTransazione)
            r.AddCell(UID_ColCodiceBP, dto.CodiceBP)
            r.AddCell(UID_ColRagioneSociale, dto.RagioneSociale)
            r.AddCell(UID_ColCodiceProgetto, dto.CodiceProgetto)
            r.AddCell(UID_ColTipoRiga, dto.TipoRiga)
            r.AddCell(UID_ColCodArtCont, dto.CodiceArticoloConto)
            r.AddCell(UID_ColDesArtCont, dto.DescrizioneArticoloConto)
            r.AddCell(UID_ColNota, dto.Nota)
            r.AddCell(UID_ColDareAvere, dto.DareAvere)
            r.AddCell(UID_ColImportoRiga, CDbl(dto.ImportoRiga))
            r.AddCell(UID_ColDataIni, dto.DataInizioCompetenza)
            r.AddCell(UID_ColDataFin, dto.DataFineCompetenza)
            r.AddCell(UID_ColGiorniTot, dto.GiorniTotali)
            r.AddCell(UID_ColImportoGg, CDbl(dto.ImportoGiornaliero))
            r.AddCell(UID_ColGiorni1, dto.Giorni1)
            r.AddCell(UID_ColValore1, CDbl(moltiplicatore * dto.Valore1))
            r.AddCell(UID_ColGiorni2, dto.Giorni2)
            r.AddCell(UID_ColValore2, CDbl(moltiplicatore * dto.Valore2))
            r.AddCell(UID_ColIdDto, dto.IdDto)

            Table.Rows.Add(r)
        Next

        ' Loading with dxs_DataOnly fills only data, so every cell UID above must match a column
        ' already defined in the grid's DataTable.
        Dim xml As String = Table.Serialize
        Try
            grdDocumenti.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, xml)
        Catch ex As Exception
            ' On a failed load, the XML is written to the temp folder under a timestamped name so
            ' the rejected data can be inspected. The error is still rethrown.
            System.IO.File.WriteAllText(IO.Path.Combine(IO.Path.GetTempPath, $"RateiRisconti_Griglia_{DateTime.Now:yyyyMMdd_HHmmss}.xml"), xml)
            Throw
        End Try
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID <> FormUniqueID Then Exit Sub
        If pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_CLICK
                    Select Case pVal.ItemUID
                        Case UID_grdDocumenti
                            ' A plain click on the header row (Row = -1) is cancelled. The same
                            ' click with any modifier key held goes through.
                            If pVal.Row = -1 And pVal.Modifiers = SAPbouiCOM.BoModifiersEnum.mt_None Then BubbleEvent = False
                    End Select
                Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED
                    ' One link column serves rows of different document types, so the link target
                    ' is taken from the pressed row's ObjType just before the link opens. This
                    ' always replaces the value set in SetControls.
                    ColDocEntry.LinkedObjectType = grdDocumenti.DataTable.GetValue(UID_ColObjType, pVal.Row).ToString
            End Select
        Else
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdOk : Manage_cmdCaricaDocumenti_Click()
                        Case UID_cmdGeneraPN : Manage_cmdGeneraPN_Click()
                        Case UID_cmdSelezionaTutto : SelezionaTutto(True)
                        Case UID_cmdDeselezionaTutto : SelezionaTutto(False)
                        Case UID_grdDocumenti : Manage_grdDocumenti_ItemPressed(pVal.ColUID, pVal.Row)
                    End Select

                Case SAPbouiCOM.BoEventTypes.et_KEY_DOWN
                    Select Case pVal.ItemUID
                        Case UID_grdDocumenti : Manage_grdDocumenti_KeyDown(pVal.ColUID, pVal.Row, pVal.CharPressed)
                    End Select

                Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                    Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent
                    oCFLEvento = pVal
                    If oCFLEvento.BeforeAction = False AndAlso oCFLEvento.SelectedObjects IsNot Nothing Then
                        Select Case oCFLEvento.ChooseFromListUID
                            Case UID_CflDivisa
                                ' Only the first selected object is used. Its value is written to
                                ' the bound data source rather than to the control.
                                SetUdsValue(Form, UID_txtDivisa, oCFLEvento.SelectedObjects.GetValue(txtDivisa.ChooseFromListAlias, 0).ToString)
                        End Select
                    End If

                Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                    ' Filters are saved on close, before the form unloads.
                    SalvaUltimiValoriUsati()

                Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                    SetColumns()

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    ' Filters and handlers are removed so no further events reach this instance
                    ' once the form is gone.
                    RemoveFilters() : RemoveHandlers()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks run in this order and stop at the first empty field, which then gets the focus.
    ''' </summary>
    Private Function ControllaDate() As Boolean
        If GetUdsValue(Form, UID_txtDataCalcolo) = "" Then
            StatusBarMsg("Indicare la data di calcolo.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataCalcolo.Active = True
            Return False
        ElseIf cboTipoData.Selected Is Nothing Then
            StatusBarMsg("Selezionare il tipo di data.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboTipoData.Active = True
            Return False
        ElseIf GetUdsValue(Form, UID_txtDataDa) = "" Then
            StatusBarMsg("Indicare la data iniziale.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataDa.Active = True
            Return False
        ElseIf GetUdsValue(Form, UID_txtDataA) = "" Then
            StatusBarMsg("Indicare la data finale.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataA.Active = True
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Controllo che sia stato selezionato almeno un documento
    ''' </summary>
    ''' <returns></returns>
    Private Function ControllaDatiGeneraPN() As Boolean
        ' This counts the grid's SelectedRows, while GetDtoSelezionati reads the Sel column.
        ' SelColChecked and SelezionaTutto keep the two in step, so any new way of ticking rows
        ' must update both.
        If grdDocumenti.Rows.SelectedRows.Count = 0 Then
            StatusBarMsg("Selezionare almeno un elemento.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
        End If
        Return True
    End Function

    Private Sub Manage_cmdCaricaDocumenti_Click()
        If Not ControllaDate() Then Exit Sub
        StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Try
            SetData()
            txtDataA.Active = False : txtDataA.Active = True
            ' SetData has already replaced the grid rows, so this counts the new result.
            If grdDocumenti.Rows.Count = 0 Then
                StatusBarMsg("Nessun documento trovato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Else
                StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Ritorna le righe selezionate dalla griglia dei documenti lavorabili
    ''' </summary>
    ''' <returns>Lista di Dto selezionate dalla griglia</returns>
    Private Function GetDtoSelezionati() As IEnumerable(Of DtoProspettoRateo)
        'le linee selezionate
        Dim SelectedIds As New List(Of Integer)
        With grdDocumenti.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                ' Rows are matched back to the loaded DTOs by IdDto, not by row index, so grid
                ' order does not matter. Every DTO in _ListaRatei with a selected IdDto is
                ' returned, including duplicates.
                If .GetValue(UID_ColSel, i).ToString = "Y" Then SelectedIds.Add(CInt(.GetValue(UID_ColIdDto, i)))
            Next
        End With

        ' The Where runs only when the result is enumerated, which happens in the generation form
        ' rather than here.
        Return From Dto In _ListaRatei
               Where SelectedIds.Contains(Dto.IdDto)
    End Function

    Private Sub Manage_cmdGeneraPN_Click()
        If Not ControllaDate() Then Exit Sub
        If Not ControllaDatiGeneraPN() Then Exit Sub
        If grdDocumenti.Rows.Count = 0 Then
            StatusBarMsg("Non è presente nessun documento.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Exit Sub
        End If
        ' MessageBox returns the 1-based index of the pressed button, so 1 means "Si".
        If sboApp.MessageBox($"{grdDocumenti.Rows.SelectedRows.Count} elementi selezionati, continuare?", 1, "Si", "No") <> 1 Then Exit Sub

        Dim dataCompetenza As Date = AddOn.StringToDate(txtDataCalcolo.String)
        ' The date is read again from the field here, so generation uses its current value, which
        ' may differ from the date of the last load.
        Dim numPn As New frmRateiRiscontiGeneraPrimaNota(dataCompetenza, GetDtoSelezionati)
        numPn.SetOwner(Me.FormUniqueID)
        ' The handler removes itself in PrimeNotaGenerateHandler, so it runs at most once per
        ' generation window.
        AddHandler numPn.PrimeNotaGenerate, AddressOf PrimeNotaGenerateHandler
        numPn.Show()

    End Sub

    Private Sub PrimeNotaGenerateHandler(sender As frmRateiRiscontiGeneraPrimaNota)
        RemoveHandler sender.PrimeNotaGenerate, AddressOf PrimeNotaGenerateHandler
        SelezionaTutto(False)
        StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        ' Selections are cleared either way. A reload is offered only while the Solo non elaborati
        ' filter is on.
        If optSoloNonElaborati.Selected AndAlso
            sboApp.MessageBox($"Operazione completata.{vbNewLine}Aggiornare l'elenco dei documenti?", 1, "Si", "No") = 1 Then
            Manage_cmdCaricaDocumenti_Click()
        End If
    End Sub

    ''' <summary>
    ''' Gestisce le modifiche alla griglia (selezioni documenti)
    ''' </summary>
    ''' <param name="colUID">UID della colonna</param>
    ''' <param name="row">numero linea</param>
    ''' <remarks></remarks>
    Private Sub Manage_grdDocumenti_ItemPressed(colUID As String, row As Integer)
        ' This is handled after the action, so the Sel cell already holds its new value. That
        ' value decides whether the row is added to or removed from SelectedRows.
        If colUID <> UID_ColSel OrElse row <= -1 Then Exit Sub 'attenzione alla riga zero.
        'Seleziona la riga
        SelColChecked(grdDocumenti.DataTable.GetValue(UID_ColSel, row).ToString = "Y", row)
    End Sub

    Private Sub Manage_grdDocumenti_KeyDown(colUID As String, row As Integer, charPressed As Integer)
        ' 32 is the space key, which toggles the Sel checkbox from the keyboard. The row is then
        ' synced as for a click.
        If colUID <> UID_ColSel OrElse charPressed <> 32 OrElse row <= -1 Then Exit Sub
        'Seleziona la riga
        SelColChecked(grdDocumenti.DataTable.GetValue(UID_ColSel, row).ToString = "Y", row)
    End Sub

    Private Sub SelezionaTutto(sel As Boolean)
        If grdDocumenti.Rows.Count = 0 Then Exit Sub
        StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        If Form.ActiveItem = UID_grdDocumenti Then Form.ActiveItem = UID_txtDataCalcolo
        Try
            Form.Freeze(True)
            'SELEZIONO LE RIGHE 
            With grdDocumenti.DataTable
                For i As Integer = 0 To .Rows.Count - 1
                    .SetValue(UID_ColSel, i, If(sel, "Y", "N"))
                Next
            End With
            If sel Then
                ' This keeps SelectedRows in step with the Sel values just written. AddRange takes
                ' the start row and the count.
                grdDocumenti.Rows.SelectedRows.AddRange(0, grdDocumenti.Rows.Count)
            Else
                grdDocumenti.Rows.SelectedRows.Clear()
            End If

            'forzo l'aggiornamento della grid
            grdDocumenti.Columns.Item(UID_ColTipoDoc).Click(0, False, 0)
            StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Catch ex As Exception
            ' On error, the progress message is cleared and the exception rethrown. The Finally
            ' still unfreezes the form.
            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
            Throw
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    Private Sub SelColChecked(checked As Boolean, row As Integer)
        Form.Freeze(True)
        Try
            _SelColChecked(checked, row)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    Private Sub _SelColChecked(checked As Boolean, row As Integer)
        If checked Then
            grdDocumenti.Rows.SelectedRows.Add(row)
        Else
            grdDocumenti.Rows.SelectedRows.Remove(row)
        End If
    End Sub

    Private Sub SalvaUltimiValoriUsati()
        My.Settings.RateiRisconti_IncludiDataCompetenzaNeiFiltri = chkIncludiDataCompetenzaNeiFiltri.Checked

        ' These codes are the ones read back in CaricaUltimiValoriUsati.
        If optVisualizzaTutti.Selected Then My.Settings.RateiRisconti_DocumentiElaborati = "T"
        If optSoloNonElaborati.Selected Then My.Settings.RateiRisconti_DocumentiElaborati = "N"
        If optSoloElaborati.Selected Then My.Settings.RateiRisconti_DocumentiElaborati = "E"

        ' The value is stored, not the description, so CaricaUltimiValoriUsati can reselect it
        ' with psk_ByValue.
        My.Settings.RateiRisconti_TipoData = cboTipoData.Selected.Value

        My.Settings.Save()
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub
#End Region
End Class
