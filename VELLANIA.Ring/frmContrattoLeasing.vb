' Drives a Business One form for editing leasing contracts that are stored as rows of a
' user-defined object table. The constructor builds the form from an XML resource, binds each item
' to a table column or to a display-only user data source, and registers its event filters and
' handlers. Item, menu, form-data and right-click events then keep a BO.ContrattoLeasing entity in
' step with the screen. FormToEntity copies the fields into that entity before each validation,
' derived-field calculation or rename, and ServiziContrattoLeasing validates, loads and renames
' the contract. Decoded descriptions are rebuilt after each load and cleared in add and find mode.
Imports VELLANIA.Common.AddOn

Partial Friend Class frmContrattoLeasing

#Region "Costanti"

    ''' <summary>
    ''' Form type passed to form creation and to the add-on's event filters. Item events are also
    ''' matched against the unique ID, so several open forms of this type stay apart.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_CONTRATTO_LEASING

    ''' <summary>
    ''' Table that backs the form's DB data source. Every table-bound read and write below addresses
    ''' its columns through this name.
    ''' </summary>
    Private Const TABLE_NAME As String = "@BRABENEX_CONTRLEASIN"
    ''' <summary>
    ''' User-defined object code set as the form's ObjectType, so the framework performs the add,
    ''' find, update and delete while this class checks the data first.
    ''' </summary>
    Private UDO_ID As String = "BRABENEX_ContrLeasin"

    'UserDataSources
    Private Const UID_txtCode As String = "txtCode"
    ''' <summary>
    ''' Item UIDs from the form XML resource. Each one is bound in SetUDSAndBind either to a column
    ''' of TABLE_NAME or to a display-only user data source.
    ''' </summary>
    Private Const UID_txtCodiceBP As String = "4"
    Private Const UID_txtRagioneSociale As String = "21"
    Private Const UID_txtNumeroContratto As String = "13"
    Private Const UID_txtDescrizione As String = "14"
    Private Const UID_txtDataInizio As String = "15"
    Private Const UID_txtNumRatePeriodiche As String = "16"
    Private Const UID_txtNumTotaleRate As String = "17"
    Private Const UID_txtImportoCanoneAnticipato As String = "18"
    Private Const UID_txtImportoCanonePeriodico As String = "19"
    Private Const UID_txtCanonePeriodicoDeducibile As String = "20"
    Private Const UID_txtValoreBene As String = "24"
    Private Const UID_txtCodiceFornitoreBene As String = "47"
    Private Const UID_txtRagSocFornitoreBene As String = "48"
    Private Const UID_txtMatricolaBene As String = "50"
    Private Const UID_txtValoreContratto As String = "26"
    Private Const UID_cboPeriodicita As String = "27"
    Private Const UID_txtDataContratto As String = "30"
    Private Const UID_txtDataFineContratto As String = "32"
    Private Const UID_txtCodiceIva As String = "34"
    Private Const UID_txtDescrizioneIva As String = "71"
    Private Const UID_txtIdBanca As String = "36"
    Private Const UID_txtDescrizioneBanca As String = "39"
    Private Const UID_txtContoLeasing As String = "42"
    Private Const UID_txtContoLeasingDescrizione As String = "70"
    Private Const UID_txtNumeroRatePrimoAnno As String = "45"
    Private Const UID_txtContoImmobilizzazione As String = "52"
    Private Const UID_txtContoImmobilizzazioneDescrizione As String = "72"
    Private Const UID_txtNote As String = "55"
    Private Const UID_txtDataRiscatto As String = "59"
    Private Const UID_txtValoreRiscatto As String = "57"
    Private Const UID_txtGiornoAddebito As String = "61"
    Private Const UID_cboAssicurazioneCompresa As String = "62"
    Private Const UID_txtDescrizioneAssicurazione As String = "65"
    Private Const UID_txtNumeroLibroCespite As String = "67"
    Private Const UID_txtNumeroLibroCespiteOfficina As String = "69"
    Private Const UID_txtAliquotaAmmortamento As String = "74"
    Private Const UID_txtAliquotaAmmortamentoPrimoAnno As String = "76"
    Private Const UID_cboContrattoConcluso As String = "77"

    'ChooseFromlist
    Private Const UID_CflBP As String = "CFL_BP"
    ''' <summary>
    ''' ChooseFromList UIDs defined in the form XML. The item event handler matches the event's
    ''' ChooseFromListUID against them to choose which fields to fill.
    ''' </summary>
    Private Const UID_CflIva As String = "CFL_IVA"
    Private Const UID_CflBanca As String = "CFL_BANCA"
    Private Const UID_CflConto As String = "CFL_CONTO"
    Private Const UID_CflFornitoreBene As String = "CFL_BP_BEN"
    Private Const UID_CflContoImmobilizzazione As String = "CFL_CONTIM"

#End Region

#Region "Variabili"

    ''' <summary>
    ''' Typed EditText references cached by SetControls. SetPickers attaches pickers to them, and
    ''' FormToEntity reads the display strings of the date fields from them.
    ''' </summary>
    Private txtCodiceBP As SAPbouiCOM.EditText
    Private txtCodiceIVA As SAPbouiCOM.EditText
    Private txtIdBanca As SAPbouiCOM.EditText
    Private txtDataInizio As SAPbouiCOM.EditText
    Private txtDataContratto As SAPbouiCOM.EditText
    Private txtDataFineContratto As SAPbouiCOM.EditText
    Private txtContoLeasing As SAPbouiCOM.EditText
    Private txtCodiceFornitoreBene As SAPbouiCOM.EditText
    Private txtContoImmobilizzazione As SAPbouiCOM.EditText
    Private txtDataRiscatto As SAPbouiCOM.EditText

    ''' <summary>
    ''' Created in CreateForm and used by every other member, so it must exist before any of them
    ''' runs.
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Saved right after creation. Item, form-data and right-click events for other forms are
    ''' ignored by comparing their FormUID with it.
    ''' </summary>
    Private FormUniqueID As String
    ''' <summary>
    ''' Entity mirror of the current record. It is rebuilt by FormToEntity, replaced on load, add
    ''' and find, and set to Nothing after a delete.
    ''' </summary>
    Private Contratto As BO.ContrattoLeasing

#End Region

#Region "New"

    ''' <summary>
    ''' Builds and configures the form. Any error is logged and reported, not rethrown, so the
    ''' caller still gets an instance even if setup failed.
    ''' </summary>
    Public Sub New()

        Try
            ' Every setup step uses Me.Form, so creation must come first. If it throws, Form stays
            ' Nothing.
            CreateForm() 'Va creata prima la form
            ' Freezing stops the client from redrawing while dozens of bindings are made. It is
            ' released after SetForm, but only on the success path.
            Form.Freeze(True)

            FormUniqueID = Me.Form.UniqueID
            SetForm()

            Form.Freeze(False)

            ' Clears the status bar once setup has finished.
            Call Common.AddOn.StatusBarMsg("")

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)

            ' A COMException with ErrorCode -10 is logged but not shown to the user. Every other
            ' error is shown in a message box that includes the form type.
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                'rimando all'utente di eviterare queste collaudate porcherie
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

#End Region

#Region "Create Form"

    ''' <summary>
    ''' Creates the form from the ContrattoLeasing XML resource. The XML is first passed through
    ''' EnableAdaptFontSizeInFormXmlData, and each instance gets a generated unique ID so several
    ''' copies can be open at once.
    ''' </summary>
    Private Sub CreateForm()

        Dim formCreationParams As SAPbouiCOM.FormCreationParams
        formCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        formCreationParams.FormType = FORM_TYPE
        formCreationParams.XmlData = Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ContrattoLeasing)
        ' UI_API  Crea automaticamente un id univoco, in caso di apertura di piu form dello stesso tipo
        formCreationParams.UniqueID = Common.AddOn.GenerateFormUID
        ' Linking the form to the UDO is what makes the framework handle add, find and navigation
        ' over TABLE_NAME.
        formCreationParams.ObjectType = UDO_ID

        '' Create the form in the SAP Business One client
        Me.Form = sboApp.Forms.AddEx(formCreationParams)

    End Sub

    ''' <summary>
    ''' Centres the form and makes it visible.
    ''' </summary>
    Public Sub Show()

        ' Let SAP Business One know that the form should be visible
        If Not Me.Form Is Nothing Then
            Common.UI.UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If

    End Sub

#End Region

#Region "SetForm"

    ''' <summary>
    ''' Order matters here. Controls must be cached before SetPickers uses them, and the data
    ''' sources must be bound before SetBrowser names the Code field. The form ends in add mode with
    ''' a fresh entity.
    ''' </summary>
    Private Sub SetForm()
        Me.Form.EnableMenu("6913", False) 'disabilita ricerca UDO Framework
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        SetBrowser()
        LoadCombo()

        Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE
        Contratto = New BO.ContrattoLeasing()
    End Sub

    ''' <summary>
    ''' Links each cached EditText to its ChooseFromList. The alias names the column of the chosen
    ''' row that the client writes into the field.
    ''' </summary>
    Private Sub SetPickers()
        txtCodiceBP.ChooseFromListUID = UID_CflBP
        txtCodiceBP.ChooseFromListAlias = "CardCode"
        txtCodiceIVA.ChooseFromListUID = UID_CflIva
        txtCodiceIVA.ChooseFromListAlias = "Code"
        txtContoLeasing.ChooseFromListUID = UID_CflConto
        txtContoLeasing.ChooseFromListAlias = "AcctCode"
        txtCodiceFornitoreBene.ChooseFromListUID = UID_CflFornitoreBene
        txtCodiceFornitoreBene.ChooseFromListAlias = "CardCode"
        txtContoImmobilizzazione.ChooseFromListUID = UID_CflContoImmobilizzazione
        txtContoImmobilizzazione.ChooseFromListAlias = "AcctCode"

    End Sub

#Region "Set Controls"
    ''' <summary>
    ''' Resolves each item UID to its EditText once, so later code avoids repeated Items lookups and
    ''' casts.
    ''' </summary>
    Private Sub SetControls()
        txtCodiceBP = CType(Me.Form.Items.Item(UID_txtCodiceBP).Specific, SAPbouiCOM.EditText)
        txtCodiceIVA = CType(Me.Form.Items.Item(UID_txtCodiceIva).Specific, SAPbouiCOM.EditText)
        txtIdBanca = CType(Me.Form.Items.Item(UID_txtIdBanca).Specific, SAPbouiCOM.EditText)
        txtDataInizio = CType(Me.Form.Items.Item(UID_txtDataInizio).Specific, SAPbouiCOM.EditText)
        txtDataContratto = CType(Me.Form.Items.Item(UID_txtDataContratto).Specific, SAPbouiCOM.EditText)
        txtDataFineContratto = CType(Me.Form.Items.Item(UID_txtDataFineContratto).Specific, SAPbouiCOM.EditText)
        txtContoLeasing = CType(Me.Form.Items.Item(UID_txtContoLeasing).Specific, SAPbouiCOM.EditText)
        txtCodiceFornitoreBene = CType(Me.Form.Items.Item(UID_txtCodiceFornitoreBene).Specific, SAPbouiCOM.EditText)
        txtContoImmobilizzazione = CType(Me.Form.Items.Item(UID_txtContoImmobilizzazione).Specific, SAPbouiCOM.EditText)
        txtDataRiscatto = CType(Me.Form.Items.Item(UID_txtDataRiscatto).Specific, SAPbouiCOM.EditText)

    End Sub
#End Region

#Region "SetUDSAndBind"
    ''' <summary>
    ''' The first group binds items to columns of TABLE_NAME, and those values are saved with the
    ''' record. The trailing comments give each column's SQL type, with dates kept as varchar(8).
    ''' The second group uses user data sources, which hold decoded names and descriptions for
    ''' display only and are never stored.
    ''' </summary>
    Private Sub SetUDSAndBind()

        ' Code is the record key. It is filled by the add handler with the next free code and is
        ' also the BrowseBy field.
        AddUDSAndBind(Me.Form, UID_txtCode, TABLE_NAME, "Code")
        AddUDSAndBind(Me.Form, UID_txtCodiceBP, TABLE_NAME, "U_CodiceBP") '							varchar(15)
        AddUDSAndBind(Me.Form, UID_txtNumeroContratto, TABLE_NAME, "U_NumContratto") '						varchar(30)
        AddUDSAndBind(Me.Form, UID_txtDescrizione, TABLE_NAME, "U_Descrizione") '							varchar(30)
        AddUDSAndBind(Me.Form, UID_txtDataInizio, TABLE_NAME, "U_DataInizio") '								varchar(8)
        AddUDSAndBind(Me.Form, UID_txtNumRatePeriodiche, TABLE_NAME, "U_NumRatePeriodo") '					varchar(3)
        AddUDSAndBind(Me.Form, UID_txtNumTotaleRate, TABLE_NAME, "U_NumRateTotali") '							varchar(3)
        AddUDSAndBind(Me.Form, UID_txtImportoCanoneAnticipato, TABLE_NAME, "U_CanoneAnticipato") '			numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtImportoCanonePeriodico, TABLE_NAME, "U_CanonePeriodico") '				numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtCanonePeriodicoDeducibile, TABLE_NAME, "U_CanonePeriodDed") '			numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtValoreBene, TABLE_NAME, "U_ValoreBene") '								numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtValoreContratto, TABLE_NAME, "U_ValoreContratto") '						numeric(19,6)
        AddUDSAndBind(Me.Form, UID_cboPeriodicita, TABLE_NAME, "U_Periodicita") '							varchar(1)
        AddUDSAndBind(Me.Form, UID_txtDataContratto, TABLE_NAME, "U_DataContratto") '						varchar(8)
        AddUDSAndBind(Me.Form, UID_txtDataFineContratto, TABLE_NAME, "U_DataFineContratto") '				varchar(8)
        AddUDSAndBind(Me.Form, UID_txtCodiceIva, TABLE_NAME, "U_CodiceIva") '								varchar(30)
        AddUDSAndBind(Me.Form, UID_txtIdBanca, TABLE_NAME, "U_IdBanca") '								varchar(3)
        AddUDSAndBind(Me.Form, UID_txtContoLeasing, TABLE_NAME, "U_ContoLeasing") '							varchar(30)
        AddUDSAndBind(Me.Form, UID_txtNumeroRatePrimoAnno, TABLE_NAME, "U_NumRatePrimoAnno") '				varchar(3)
        AddUDSAndBind(Me.Form, UID_txtCodiceFornitoreBene, TABLE_NAME, "U_FornitoreBene") '					varchar(15)
        AddUDSAndBind(Me.Form, UID_txtMatricolaBene, TABLE_NAME, "U_MatricolaBene") '						varchar(20)
        AddUDSAndBind(Me.Form, UID_txtContoImmobilizzazione, TABLE_NAME, "U_ContoImmob") '					varchar(30)
        AddUDSAndBind(Me.Form, UID_txtNote, TABLE_NAME, "U_Note") '										varchar(255)
        AddUDSAndBind(Me.Form, UID_txtDataRiscatto, TABLE_NAME, "U_DataRiscatto") '						varchar(8)
        AddUDSAndBind(Me.Form, UID_txtValoreRiscatto, TABLE_NAME, "U_ValoreRiscatto") '						numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtGiornoAddebito, TABLE_NAME, "U_GiornoAddebito") '					varchar(3)
        AddUDSAndBind(Me.Form, UID_cboAssicurazioneCompresa, TABLE_NAME, "U_AssicurazComp") '				varchar(1)
        AddUDSAndBind(Me.Form, UID_txtDescrizioneAssicurazione, TABLE_NAME, "U_AssicurazDes") '				varchar(60)
        AddUDSAndBind(Me.Form, UID_txtNumeroLibroCespite, TABLE_NAME, "U_NumLibroCes") '					varchar(10)
        AddUDSAndBind(Me.Form, UID_txtNumeroLibroCespiteOfficina, TABLE_NAME, "U_NumLibroCesOff") '			varchar(10)
        AddUDSAndBind(Me.Form, UID_txtAliquotaAmmortamento, TABLE_NAME, "U_AliqAmmortam") '					numeric(19,6)
        AddUDSAndBind(Me.Form, UID_txtAliquotaAmmortamentoPrimoAnno, TABLE_NAME, "U_AliqAmmort1A") '			numeric(19,6)
        AddUDSAndBind(Me.Form, UID_cboContrattoConcluso, TABLE_NAME, "U_Concluso") '						varchar(1)

        ' UserDataSources
        AddUDSAndBind(Me.Form, UID_txtRagioneSociale, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtDescrizioneBanca, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtRagSocFornitoreBene, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtContoLeasingDescrizione, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtContoImmobilizzazioneDescrizione, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtDescrizioneIva, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 50)

    End Sub
#End Region

#Region "Set Event Filters"
    ''' <summary>
    ''' Subscribes every event type for this form type through the add-on's shared filter list.
    ''' </summary>
    Private Sub SetEventFilters()

        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub


    ''' <summary>
    ''' Called on form unload, so the shared filter list no longer routes events of this form type
    ''' to the add-on.
    ''' </summary>
    Private Sub RemoveFilters()

        RemoveEventFilters(FORM_TYPE)

    End Sub
#End Region

#Region "SetBrowseBy"
    ''' <summary>
    ''' Record navigation (first, previous, next, last) moves by the Code field.
    ''' </summary>
    Private Sub SetBrowser()
        Me.Form.DataBrowser.BrowseBy = UID_txtCode
    End Sub
#End Region

#Region "Carica Combo"
    Private Sub LoadCombo()
    End Sub


#End Region

#End Region

#Region "SBO_ApplicationEvents"

    ''' <summary>
    ''' Handles only after-action events of this form. Any exception is shown in the status bar and
    ''' a message box and logged, so it never reaches the caller.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        'Eventi di tipo Item
        If pVal.FormUID = FormUniqueID Then
            Try
                If Not pVal.BeforeAction Then
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                        Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT

                        ' Any changed field in add or update mode triggers a recalculation of the
                        ' derived deductible instalment field. The check is not limited to the
                        ' fields that feed it.
                        Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                            If (Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE _
                                    Or Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE) _
                                    AndAlso pVal.ItemChanged Then
                                RebindCampiCalcolati()
                            End If

                            ' In add mode the contract number is upper-cased after editing, so for
                            ' example "ab12" is stored as "AB12". In other modes the field is
                            ' disabled by AbilitaCampiModifica.
                            Select Case pVal.ItemUID
                                Case UID_txtNumeroContratto
                                    If Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE _
                                        AndAlso pVal.ItemChanged Then
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroContratto, GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroContratto).ToUpper)
                                    End If
                            End Select

                        ' After a pick, the key of the chosen row goes into the table-bound field
                        ' and its readable name goes into the display-only user data source. Only
                        ' the first selected row (index 0) is read.
                        Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                            Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent
                            oCFLEvento = pVal

                            If oCFLEvento.BeforeAction Then
                                ' True pre action False post action

                            ElseIf Not oCFLEvento.SelectedObjects Is Nothing Then

                                Select Case oCFLEvento.ChooseFromListUID
                                    Case UID_CflBP
                                        ' A missing column or an empty selection only produces a
                                        ' beep, so the BP code and name may stay unchanged.
                                        Try
                                            SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceBP, oCFLEvento.SelectedObjects.GetValue("CardCode", 0).ToString)
                                            SetUdsValue(Me.Form, UID_txtRagioneSociale, oCFLEvento.SelectedObjects.GetValue("CardName", 0).ToString)
                                        Catch ex As Exception
                                            Beep()
                                        End Try
                                    Case UID_CflIva
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceIva, oCFLEvento.SelectedObjects.GetValue("Code", 0).ToString)
                                        SetUdsValue(Me.Form, UID_txtDescrizioneIva, oCFLEvento.SelectedObjects.GetValue("Name", 0).ToString)
                                    Case UID_CflBanca
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtIdBanca, oCFLEvento.SelectedObjects.GetValue("AbsEntry", 0).ToString)
                                        ' The bank description is built as account number, a dash,
                                        ' then IBAN. LoadCampiDecodifica uses the same format when
                                        ' a record is reloaded.
                                        SetUdsValue(Me.Form, UID_txtDescrizioneBanca, CStr(oCFLEvento.SelectedObjects.GetValue("Account", 0)) & "-" & CStr(oCFLEvento.SelectedObjects.GetValue("IBAN", 0)))

                                    Case UID_CflConto
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoLeasing, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                                        SetUdsValue(Me.Form, UID_txtContoLeasingDescrizione, oCFLEvento.SelectedObjects.GetValue("AcctName", 0).ToString)
                                    Case UID_CflFornitoreBene
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceFornitoreBene, oCFLEvento.SelectedObjects.GetValue("CardCode", 0).ToString)
                                        SetUdsValue(Me.Form, UID_txtRagSocFornitoreBene, oCFLEvento.SelectedObjects.GetValue("CardName", 0).ToString)
                                    Case UID_CflContoImmobilizzazione
                                        SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoImmobilizzazione, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                                        SetUdsValue(Me.Form, UID_txtContoImmobilizzazioneDescrizione, oCFLEvento.SelectedObjects.GetValue("AcctName", 0).ToString)

                                End Select

                                ' Writing to the data sources from code does not by itself mark a
                                ' loaded record as changed. Switching from OK to update mode lets
                                ' the user save the picked values.
                                If Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE Then

                                    Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE

                                End If
                            End If
                        ' Detaches this form's filters and handlers when it unloads, so the closed
                        ' instance receives no more events.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                            RemoveFilters()
                            RemoveHandlers()

                    End Select
                End If
            Catch ex As Exception
                Call StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Menu events carry no form ID, so the handler acts only when this form is the selected one,
    ''' and only in the after-action phase.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

        Try
            If Me.Form.Selected Then
                If Not pVal.BeforeAction Then
                    Select Case pVal.MenuUID
                        Case "1282", "1281" 'Add or Find
                            ' Add and Find both start with a new empty entity. The contract number
                            ' field is re-enabled so it can be entered or searched on, and the
                            ' decoded descriptions are cleared, since they belong to no record.
                            Contratto = New BO.ContrattoLeasing()
                            AbilitaCampiNuovoCerca()
                            SbiancaCampiDecodifica()
                        Case mdlCostantiUtente.UID_MY_MENU_CONTRATTO_LEASING_RINOMINA
                            Manage_RinominaContratto_Click()
                    End Select
                End If
            End If
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            Call StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Before-action phase: validates the data and can cancel add, update or delete by setting
    ''' BubbleEvent to False. After-action phase: refreshes the entity, the enabled state and the
    ''' descriptions to match the outcome.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            Try
                If BusinessObjectInfo.BeforeAction Then
                    Select Case BusinessObjectInfo.EventType
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                            ' ControllaDati copies the screen into Contratto before validating.
                            ' Only then is the next free Code taken from the user table and
                            ' written to both the entity and the Code data source, so the row is
                            ' saved under that key.
                            If ControllaDati() Then
                                Dim newId As String = Common.DAL.UserTableDM.GetNextCodice(TABLE_NAME)
                                Contratto.Id = newId
                                SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCode, newId)
                            Else
                                ' On failure, the validation message is shown and the add is
                                ' cancelled. The form keeps its values so the user can correct
                                ' them.
                                sboApp.MessageBox(ServiziContrattoLeasing.MessaggioValidazione)
                                BubbleEvent = False
                            End If

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                            If ControllaDati() Then
                            Else
                                sboApp.MessageBox(ServiziContrattoLeasing.MessaggioValidazione)
                                BubbleEvent = False
                            End If

                        ' Deletion is checked by a separate rule set, ValidaElimina, against the
                        ' entity rebuilt from the current screen.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                            If ControllaDatiElimina() Then
                            Else
                                sboApp.MessageBox(ServiziContrattoLeasing.MessaggioValidazione)
                                BubbleEvent = False
                            End If


                    End Select
                Else
                    Select Case BusinessObjectInfo.EventType
                        ' After a record loads, the contract number is locked, the descriptions
                        ' are rebuilt from master data, and the entity is reloaded through the
                        ' service by contract number, not by Code.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                            AbilitaCampiModifica()
                            LoadCampiDecodifica()
                            CaricaContratto()

                        ' After a successful add, the descriptions are cleared and a new entity is
                        ' created for the next record.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                            SbiancaCampiDecodifica()
                            Contratto = New BO.ContrattoLeasing()

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                            AbilitaCampiNuovoCerca()
                            SbiancaCampiDecodifica()
                            ' With Contratto set to Nothing, RebindCampiCalcolati does nothing
                            ' until Add, Find or a load assigns a new entity.
                            Contratto = Nothing
                    End Select
                End If

            Catch ex As Exception
                Call StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Right-clicking the form background (empty ItemUID) before the action, in OK mode, adds the
    ''' rename entry. Any other right-click event of this form removes it, including the
    ''' after-action phase.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        'Eventi di tipo RightClick
        If eventInfo.FormUID = FormUniqueID Then
            Try
                If eventInfo.BeforeAction AndAlso
                    eventInfo.ItemUID = "" AndAlso
                    Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE Then
                    CreaMenuContestuale()
                Else
                    RimuoviMenuContestuale()
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

#End Region

#Region "Menu contestuale"

    ''' <summary>
    ''' Adds the rename entry at position 1 under menu 1280, using the same menu UID that
    ''' SBO_Application_MenuEvent dispatches to Manage_RinominaContratto_Click.
    ''' </summary>
    Private Sub CreaMenuContestuale()
        Dim oMenuItem As SAPbouiCOM.MenuItem

        'Imposto il popUpMenu
        oMenuItem = sboApp.Menus.Item("1280") 'Menu "Database"
        oMenuItem.SubMenus.Add(mdlCostantiUtente.UID_MY_MENU_CONTRATTO_LEASING_RINOMINA,
                                "Rinomina numero contratto",
                                SAPbouiCOM.BoMenuType.mt_STRING, 1)

    End Sub

    ''' <summary>
    ''' Removes the rename entry by its UID through the shared EliminaMenu helper.
    ''' </summary>
    Private Sub RimuoviMenuContestuale()

        EliminaMenu(mdlCostantiUtente.UID_MY_MENU_CONTRATTO_LEASING_RINOMINA)

    End Sub


#End Region

#Region "Decodifiche"

    ''' <summary>
    ''' Blanks every display-only description. The table-bound codes are left untouched.
    ''' </summary>
    Private Sub SbiancaCampiDecodifica()
        SetUdsValue(Me.Form, UID_txtRagioneSociale, "")
        SetUdsValue(Me.Form, UID_txtDescrizioneBanca, "")
        SetUdsValue(Me.Form, UID_txtRagSocFornitoreBene, "")
        SetUdsValue(Me.Form, UID_txtContoLeasingDescrizione, "")
        SetUdsValue(Me.Form, UID_txtContoImmobilizzazioneDescrizione, "")
        SetUdsValue(Me.Form, UID_txtDescrizioneIva, "")
    End Sub

    ''' <summary>
    ''' Rebuilds each description from master data through the DI API. When a lookup key is missing
    ''' or not found, the description becomes an empty string, so no stale text stays from the
    ''' previous record.
    ''' </summary>
    Private Sub LoadCampiDecodifica()
        Dim partner As SAPbobsCOM.BusinessPartners
        Dim conti As SAPbobsCOM.ChartOfAccounts
        Dim gruppiIva As SAPbobsCOM.VatGroups
        Dim v_val As String

        partner = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
        conti = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oChartOfAccounts)
        gruppiIva = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)

        ' The same BusinessPartners object is reused for the customer and later for the goods
        ' supplier. Each GetByKey repositions it, so CardName must be read right after each call.
        If partner.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceBP)) Then
            v_val = partner.CardName
        Else
            v_val = ""
        End If
        SetUdsValue(Me.Form, UID_txtRagioneSociale, v_val)
        Dim IdBanka, DescrizBanca As String
        IdBanka = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtIdBanca)
        DescrizBanca = ""
        ' The bank key is an integer. Empty or non-numeric text such as "" skips the lookup and
        ' leaves the description empty.
        If IsNumeric(IdBanka) Then
            Dim banca As SAPbobsCOM.HouseBankAccounts
            banca = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
            If banca.GetByKey(CInt(IdBanka)) Then
                DescrizBanca = banca.AccNo & "-" & banca.IBAN
            End If
        End If
        SetUdsValue(Me.Form, UID_txtDescrizioneBanca, DescrizBanca)
        If partner.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceFornitoreBene)) Then
            v_val = partner.CardName
        Else
            v_val = ""
        End If
        SetUdsValue(Me.Form, UID_txtRagSocFornitoreBene, v_val)
        ' Both account fields use the one ChartOfAccounts object, which is repositioned by each
        ' GetByKey before Name is read.
        If conti.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoLeasing)) Then
            v_val = conti.Name
        Else
            v_val = ""
        End If
        SetUdsValue(Me.Form, UID_txtContoLeasingDescrizione, v_val)
        If conti.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoImmobilizzazione)) Then
            v_val = conti.Name
        Else
            v_val = ""
        End If
        SetUdsValue(Me.Form, UID_txtContoImmobilizzazioneDescrizione, v_val)
        If gruppiIva.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceIva)) Then
            v_val = gruppiIva.Name
        Else
            v_val = ""
        End If
        SetUdsValue(Me.Form, UID_txtDescrizioneIva, v_val)
    End Sub
#End Region

#Region "Calcolo campi"

    ''' <summary>
    ''' Copies the screen into the entity and writes the entity's computed
    ''' CanoneDeducibileGiornaliero back into the U_CanonePeriodDed field as a data-source string.
    ''' The form is frozen during the update.
    ''' </summary>
    Private Sub RebindCampiCalcolati()
        ' After a delete Contratto is Nothing, and FormToEntity would fail on it, so the step is
        ' skipped.
        If Contratto Is Nothing Then Exit Sub
        Try
            Form.Freeze(True)
            FormToEntity()
            SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCanonePeriodicoDeducibile, DecimalToUdsString(Contratto.CanoneDeducibileGiornaliero))
        Catch ex As Exception
            ' The exception is rethrown for the item event handler to report. The Finally block
            ' still unfreezes the form first.
            Throw
        Finally
            Form.Freeze(False)
        End Try

    End Sub

#End Region

#Region "Entità"

    ''' <summary>
    ''' Copies every table-bound field into Contratto. Text values are taken as they are, amounts
    ''' through UdsStringToDecimal, and dates from each control's displayed string through
    ''' StringToB1NullDate.
    ''' </summary>
    Private Sub FormToEntity()
        Contratto.Id = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCode) '							varchar(30)
        Contratto.CodiceBP = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceBP) '							varchar(15)
        Contratto.NumeroContratto = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroContratto) '			varchar(30)
        Contratto.Descrizione = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtDescrizione) '					varchar(30)
        Contratto.DataInizio = StringToB1NullDate(txtDataInizio.String) '										varchar(8)
        Dim E As String
        ' Instalment counts are set only when the text is numeric. For example, "" or "x" leaves
        ' the entity's previous value in place instead of setting zero.
        E = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumRatePeriodiche)
        If IsNumeric(E) Then Contratto.NumeroRatePeriodiche = CInt(E) '								varchar(3)
        E = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumTotaleRate)
        If IsNumeric(E) Then Contratto.NumeroTotaleRate = CInt(E) '									varchar(3)
        Contratto.ImportoCanoneAnticipato = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtImportoCanoneAnticipato)) '	numeric(19,6)
        Contratto.ImportoCanonePeriodico = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtImportoCanonePeriodico)) '		numeric(19,6)
        Contratto.ValoreBene = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtValoreBene)) '							numeric(19,6)
        Contratto.ValoreContratto = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtValoreContratto)) '				numeric(19,6)
        Dim Periodic As String = GetUdsDbValue(Me.Form, TABLE_NAME, UID_cboPeriodicita)
        ' The one-letter codes M, T and A map to monthly, quarterly and yearly. Any other value,
        ' including empty, becomes None.
        Select Case Periodic
            Case "M" : Contratto.Periodicita = BO.ContrattoLeasing.EnPeriodicita.Mensile
            Case "T" : Contratto.Periodicita = BO.ContrattoLeasing.EnPeriodicita.Trimestrale
            Case "A" : Contratto.Periodicita = BO.ContrattoLeasing.EnPeriodicita.Annuale
            Case Else : Contratto.Periodicita = BO.ContrattoLeasing.EnPeriodicita.None
        End Select '									varchar(1)
        Contratto.DataContratto = StringToB1NullDate(txtDataContratto.String) '									varchar(8)
        Contratto.DataFineContratto = StringToB1NullDate(txtDataFineContratto.String) '						varchar(8)
        Contratto.CodiceIva = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceIva) '							varchar(30)
        Dim Edit As String
        Edit = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtIdBanca)
        ' An empty bank ID becomes 0. Any other text is converted implicitly to the property's
        ' type on assignment. The same pattern is used below for first-year instalments and debit
        ' day.
        Contratto.IdBanca = IIf(Edit = "", 0, Edit)
        '								varchar(3)
        Contratto.ContoLeasing = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoLeasing) '					varchar(30)
        Edit = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroRatePrimoAnno)
        Contratto.NumeroRatePrimoAnno = IIf(Edit = "", 0, Edit)
        '				varchar(3)
        Contratto.CodiceFornitoreBene = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCodiceFornitoreBene) '		varchar(15)
        Contratto.MatricolaBene = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtMatricolaBene) '					varchar(20)
        Contratto.ContoImmobilizzazione = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtContoImmobilizzazione) '	varchar(30)
        Contratto.Note = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNote) '										varchar(255)
        Contratto.DataRiscatto = StringToB1NullDate(txtDataRiscatto.String) '								varchar(8)
        Contratto.ValoreRiscatto = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtValoreRiscatto)) ' numeric(19,6)
        Edit = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtGiornoAddebito)
        Contratto.GiornoAddebito = IIf(Edit = "", 0, Edit)

        '			varchar(3)
        Contratto.AssicurazioneCompresa = IIf(GetUdsDbValue(Me.Form, TABLE_NAME, UID_cboAssicurazioneCompresa) = "S", True, False) 'varchar(1)
        Contratto.DescrizioneAssicurazione = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtDescrizioneAssicurazione) '			varchar(60)
        Contratto.NumeroLibroCespite = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroLibroCespite) '						varchar(10)
        Contratto.NumeroLibroCespiteOfficina = GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroLibroCespiteOfficina) '		varchar(10)
        Contratto.AliquotaAmmortamento = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtAliquotaAmmortamento)) '	numeric(19,6)
        Contratto.AliquotaAmmortamentoPrimoAnno = UdsStringToDecimal(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtAliquotaAmmortamentoPrimoAnno)) ' numeric(19,6)
        Contratto.ContrattoConcluso = (GetUdsDbValue(Me.Form, TABLE_NAME, UID_cboContrattoConcluso) = "S") 'varchar(1)

    End Sub

#End Region

#Region "Abilita/disabilita campi"

    ''' <summary>
    ''' In a loaded record the contract number can be changed only through the rename context menu.
    ''' </summary>
    Private Sub AbilitaCampiModifica()
        Me.Form.Items.Item(UID_txtNumeroContratto).Enabled = False
    End Sub

    ''' <summary>
    ''' In add and find mode the contract number must be editable, to enter a new one or to search
    ''' by it.
    ''' </summary>
    Private Sub AbilitaCampiNuovoCerca()
        Me.Form.Items.Item(UID_txtNumeroContratto).Enabled = True
    End Sub


#End Region

#Region "Validazione dati prima del salvataggio"

    ''' <summary>
    ''' Refreshes the entity from the screen before running the service's save rules, so validation
    ''' always sees the values about to be stored.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        FormToEntity()
        ControllaDati = ServiziContrattoLeasing.Valida(Contratto)
    End Function

    ''' <summary>
    ''' Same refresh, followed by the service's delete rules.
    ''' </summary>
    Private Function ControllaDatiElimina() As Boolean
        FormToEntity()
        ControllaDatiElimina = ServiziContrattoLeasing.ValidaElimina(Contratto)
    End Function

#End Region

#Region "Carica Contratto attuale"

    ''' <summary>
    ''' Replaces the entity with the stored contract looked up by contract number. The rename prompt
    ''' then shows this entity's number as the old value.
    ''' </summary>
    Private Sub CaricaContratto()
        Contratto = ServiziContrattoLeasing.GetByKey(GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtNumeroContratto))
    End Sub

#End Region

#Region "Menu avanzati"
    ''' <summary>
    ''' Asks for a new number, confirms it, then calls the service to rename the loaded contract and
    ''' reloads the form. It is reachable only from the context menu, which is offered in OK mode,
    ''' so Contratto has been loaded.
    ''' </summary>
    Private Sub Manage_RinominaContratto_Click()

        Dim nuovoNumeroContratto As String
        ' The 30-character limit matches the varchar(30) contract number column.
        nuovoNumeroContratto = Common.UI.UiUtils.InputBox("Indicare il nuovo numero di contratto",
                                                             "Contratto:",
                                                             "",
                                                             SAPbouiCOM.BoDataType.dt_SHORT_TEXT,
                                                             30)
        ' A blank or whitespace-only answer cancels with a warning before anything changes.
        If nuovoNumeroContratto.Trim = "" Then
            StatusBarMsg("Operazione annullata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Return
        End If


        Dim reply As Integer
        reply = sboApp.MessageBox(String.Format("Si conferma la rinomina del contratto da '{0}' a '{1}' ?",
                                                 Me.Contratto.NumeroContratto,
                                                 nuovoNumeroContratto),
                                  1, "Si", "No")

        ' Button 1 is "Si". Any other answer leaves the contract unchanged without a message.
        If reply = 1 Then
            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Form.Freeze(True)
            Try
                ServiziContrattoLeasing.RinominaNumeroContratto(Contratto, nuovoNumeroContratto)
                ' The reload shows the renamed record. Because it runs inside the Try block, a
                ' failed rename skips the reload and the success message.
                sboApp.ActivateMenuItem("1304") 'Reload current form
                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
            Finally
                ' Unfreezing in Finally keeps the form usable even when the rename throws.
                Form.Freeze(False)
            End Try
        End If

    End Sub
#End Region

#Region "Gestione chiusura"

    ''' <summary>
    ''' Closing raises the form unload event. The item event handler then removes this form's
    ''' filters and handlers.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region


End Class
