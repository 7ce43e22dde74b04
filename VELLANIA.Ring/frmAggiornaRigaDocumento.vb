' Shows a dialog for editing the accrual/deferral and leasing user fields of one line of an SAP
' Business One document. The constructor sets the document's current line, builds the form from an
' XML resource, binds each control to a user data source and fills the controls from that line's
' user fields. Pressing OK validates the dates and the leasing contract, writes the values back to
' the same current line, closes the form and raises OkPremuto. While an owner form is set, clicks
' and right-clicks on the owner are cancelled and this form is brought forward instead.
Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.Servizi
Imports SAPbouiCOM

Partial Friend Class frmAggiornaRigaDocumento

#Region "UID"

    ''' <summary>
    ''' Used both as the form type at creation and as the key for registering and removing the event
    ''' filter.
    ''' </summary>
    Dim FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_AGGIORNA_RIGA_DOCUMENTO

    Private Const UID_chkRateo As String = "chkRateo"
    Private Const UID_txtDataInizioCompetenza As String = "txtDataIni"
    Private Const UID_txtDataFineCompetenza As String = "txtDataFin"
    Private Const UID_txtNumeroContrattoLeasing As String = "txtNuCoLea"
    Private Const UID_chkIncludiInProspettoLeasing As String = "chkIncPrLe"
    Private Const UID_chkRRApplicaATutteLeRighe As String = "chkRRAppli"

    ''' <summary>
    ''' Chooser defined in the form XML; its conditions are filled in at runtime by SetCflContratto.
    ''' </summary>
    Private Const UID_CflContratto As String = "CFL_CONLEA"


    Private Const UID_cmdOk As String = "cmdOk"

#End Region

#Region "Controlli"

    Private chkRateo As CheckBox
    Private txtDataInizioCompetenza As EditText
    Private txtDataFineCompetenza As EditText
    Private txtNumeroContrattoLeasing As EditText
    Private chkIncludiInProspettoLeasing As CheckBox
    Private chkRRApplicaATutteLeRighe As CheckBox


#End Region

#Region "Membri della classe"

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    ''' <summary>
    ''' An empty value turns off the blocking of the owner form's events.
    ''' </summary>
    Private _OwnerUID As String = ""
    ''' <summary>
    ''' Document shared with the caller; every read and write here goes to its current line.
    ''' </summary>
    Private _Doc As SAPbobsCOM.Documents
    Private _Linea As Integer

#End Region

#Region "Costruttore"

    ''' <summary>
    ''' Exceptions are caught and logged, not rethrown, so a failed load leaves the object alive
    ''' with Form possibly Nothing.
    ''' </summary>
    Public Sub New(ByVal doc As SAPbobsCOM.Documents, ByVal linea As Integer)
        MyBase.New()

        Me._Doc = doc
        Me._Linea = linea

        ' Precondition for SetData and FormToEntity, which both read Lines without choosing a
        ' line; if the caller moves the current line before OK, the values land on that other
        ' line.
        Me._Doc.Lines.SetCurrentLine(linea)

        'creazione maschera
        Try

            CreateForm()

            ' Freezing stops the form from repainting while the controls are set up.
            Me.Form.Freeze(True)

            Me.FormUniqueID = Me.Form.UniqueID

            'inizializzazioni generali
            SetForm()

            Me.Form.Freeze(False)

            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

        Catch ex As Exception

            Common.Servizi.ServiziLog.LogException(ex)

            ' A COMException with error code -10 is only logged; any other exception is also shown
            ' to the user in a message box.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then

                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))

            End If

        End Try

    End Sub

#End Region

#Region "CreateForm"

    Private Sub CreateForm()

        Dim formCreationParams As SAPbouiCOM.FormCreationParams
        formCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        formCreationParams.FormType = FORM_TYPE
        ' The form layout comes from the RigaDocumentoUF resource, passed through a helper that
        ' enables font-size adaptation.
        formCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.RigaDocumentoUF)
        formCreationParams.UniqueID = AddOn.GenerateFormUID

        Me.Form = AddOn.sboApp.Forms.AddEx(formCreationParams)

    End Sub

#End Region

#Region "Eventi pubblici"

    Public Sub Show()
        ' Guards against a constructor that failed before the form was created.
        If Not Me.Form Is Nothing Then
            UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True

            ' Puts the cursor on the start date when the form opens.
            Me.txtDataInizioCompetenza.Active = True

        End If

    End Sub

    Public Sub SetOwner(ByVal ownerUID As String)

        Me._OwnerUID = ownerUID

    End Sub

#End Region

#Region "Inizializzazione form"

    ''' <summary>
    ''' Order matters: controls must be fetched before binding, and the chooser's control link
    ''' (SetPickers) is set before its conditions (SetCfls).
    ''' </summary>
    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        SetData()
        SetCfls()

        ' Turns off two form menu commands by their IDs and disables form settings.
        Me.Form.EnableMenu("1282", False)
        Me.Form.EnableMenu("1281", False)

        Me.Form.Settings.Enabled = False

    End Sub

    Private Sub SetPickers()

        txtNumeroContrattoLeasing.ChooseFromListUID = UID_CflContratto
        txtNumeroContrattoLeasing.ChooseFromListAlias = "U_NumContratto"

    End Sub

    Private Sub SetControls()

        chkRateo = Form.Items.Item(UID_chkRateo).Specific
        txtDataInizioCompetenza = Form.Items.Item(UID_txtDataInizioCompetenza).Specific
        txtDataFineCompetenza = Form.Items.Item(UID_txtDataFineCompetenza).Specific
        txtNumeroContrattoLeasing = Form.Items.Item(UID_txtNumeroContrattoLeasing).Specific
        chkIncludiInProspettoLeasing = Form.Items.Item(UID_chkIncludiInProspettoLeasing).Specific
        chkRRApplicaATutteLeRighe = Form.Items.Item(UID_chkRRApplicaATutteLeRighe).Specific

    End Sub

    Private Sub SetUDSAndBind()

        ' Each control is bound to its own user data source (UDS_1 to UDS_6); checkbox values are
        ' then read and written through these sources, not through Checked. The contract number
        ' source is limited to 30 characters.
        AddOn.AddUDSAndBind(Form, UID_chkRateo, "UDS_1", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(Form, UID_txtDataInizioCompetenza, "UDS_2", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_txtDataFineCompetenza, "UDS_3", BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_txtNumeroContrattoLeasing, "UDS_4", BoDataType.dt_SHORT_TEXT, 30)
        AddOn.AddUDSAndBind(Form, UID_chkIncludiInProspettoLeasing, "UDS_5", BoDataType.dt_SHORT_TEXT)
        AddOn.AddUDSAndBind(Form, UID_chkRRApplicaATutteLeRighe, "UDS_6", BoDataType.dt_SHORT_TEXT)


    End Sub

    Private Sub SetEventFilters()

        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub

    Private Sub RemoveFilters()

        AddOn.RemoveEventFilters(FORM_TYPE)

    End Sub

    Private Sub SetCfls()

        SetCflContratto()

    End Sub

    Private Sub SetCflContratto()

        Dim cfl As SAPbouiCOM.ChooseFromList = Me.Form.ChooseFromLists.Item(UID_CflContratto)

        Dim cons As SAPbouiCOM.Conditions = cfl.GetConditions()

        ' Adds a condition so the chooser only lists contracts whose U_CodiceBP equals the
        ' document's business partner code.
        Dim cond As SAPbouiCOM.Condition = cons.Add()
        cond.Alias = "U_CodiceBP"
        cond.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        cond.CondVal = _Doc.CardCode
        cfl.SetConditions(cons)


    End Sub

    Private Sub SetData()

        Try

            ' The checkboxes are set through their data sources with the raw field value; the
            ' "apply to all lines" checkbox is not loaded from the line and keeps its initial
            ' state.
            AddOn.SetUdsValue(Form, UID_chkRateo, CStr(_Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RateoRisc").Value))
            ' Date fields go through CDate and then AddOn.DateToString to fill the edit texts.
            Me.txtDataInizioCompetenza.String = AddOn.DateToString(CDate(_Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataIni").Value))
            Me.txtDataFineCompetenza.String = AddOn.DateToString(CDate(_Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataFin").Value))
            Me.txtNumeroContrattoLeasing.String = CStr(_Doc.Lines.UserFields.Fields.Item("U_BRABENEX_ConLeasing").Value)
            AddOn.SetUdsValue(Form, UID_chkIncludiInProspettoLeasing, CStr(_Doc.Lines.UserFields.Fields.Item("U_BRABENEX_IncLeasing").Value))

        Catch ex As Exception

            ' A failure while loading is logged and shown, but the form still opens with whatever
            ' controls were filled.
            Common.Servizi.ServiziLog.LogException(ex)

            AddOn.sboApp.MessageBox(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Eventi Applicazione"

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

        ' While an owner is set, a right-click on the owner form is cancelled and focus moves
        ' here, so the owner cannot be used until this form closes.
        If Me._OwnerUID <> "" AndAlso eventInfo.FormUID = Me._OwnerUID Then

            Me.Form.Select()

            BubbleEvent = False

        End If

    End Sub

#End Region

#Region "Eventi Form"

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)

        ' Same blocking for any item event on the owner form; this runs before the FormUID check
        ' so it applies to events from other forms.
        If Me._OwnerUID <> "" AndAlso pVal.FormUID = Me._OwnerUID Then

            Me.Form.Select()

            BubbleEvent = False

        End If

        If pVal.FormUID <> Me.FormUniqueID Then Exit Sub

        ' Only after-action events are handled, so none of the cases below can cancel the action.
        If Not pVal.BeforeAction Then

            Select Case pVal.EventType

                Case BoEventTypes.et_ITEM_PRESSED

                    Select Case pVal.ItemUID
                        Case UID_cmdOk : Manage_cmdOK_Click()

                    End Select

                Case BoEventTypes.et_CHOOSE_FROM_LIST

                    Dim cflev As ChooseFromListEvent = pVal

                    If cflev.BeforeAction Then Exit Sub

                    ' Nothing to copy when nothing was picked.
                    If cflev.SelectedObjects Is Nothing Then Exit Sub

                    ' Takes the contract number of the first selected row and writes it to UDS_4,
                    ' which the bound edit text then shows.
                    AddOn.SetUdsValue(Form, UID_txtNumeroContrattoLeasing, cflev.SelectedObjects.GetValue("U_NumContratto", 0).ToString)

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

                    ' Stops receiving events once this form is unloaded.
                    RemoveFilters()
                    RemoveHandlers()

            End Select

        End If


    End Sub

#End Region

#Region "cmdOk_Click"

    ''' <summary>
    ''' Tells the caller that the line's fields have been written, and whether the caller should
    ''' copy the accrual/deferral values to every line.
    ''' </summary>
    Friend Event OkPremuto(ByVal aggiornaRateiRiscontiDiTutteLeRighe As Boolean, ByVal sender As frmAggiornaRigaDocumento)

    Private Sub Manage_cmdOK_Click()

        Dim aggiornaRateiRiscontiDiTUtteLeRighe As Boolean


        Try

            If ControllaDati() Then

                If chkRRApplicaATutteLeRighe.Checked Then
                    ' MessageBox returns the number of the button pressed, so 2 means the second
                    ' button, "No", and the save is cancelled with the form left open.
                    If AddOn.sboApp.MessageBox("Si conferma l'applicazione a tutte le righe delle informazioni relative ai ratei / risconti ?", 2, "Si", "No") = 2 Then
                        Exit Sub
                    End If
                End If

                FormToEntity()

                ' Read before Close so the value handed to the event does not depend on the closed
                ' form.
                aggiornaRateiRiscontiDiTUtteLeRighe = chkRRApplicaATutteLeRighe.Checked

                ' The form is closed before the event is raised; handlers receive the already
                ' updated document through the sender.
                Me.Close()

                RaiseEvent OkPremuto(aggiornaRateiRiscontiDiTUtteLeRighe, Me)

            End If


        Catch ex As Exception

            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)

            AddOn.sboApp.MessageBox(ex.Message)

            Common.Servizi.ServiziLog.LogException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Controlli prima della validazione 
    ''' </summary>
    Private Function ControllaDati() As Boolean

        Dim esito As Boolean

        ' Empty or unparsable text is passed on as a null date, and the date rule decides,
        ' according to the accrual checkbox, whether that is allowed.
        Dim dataInizioCompetenza As Date? = AddOn.StringToNullableDate(txtDataInizioCompetenza.String)
        Dim dataFineCompetenza As Date? = AddOn.StringToNullableDate(txtDataFineCompetenza.String)

        If Not ServiziDocumento.ValidaDateCompetenzaRateiRisconti(chkRateo.Checked, dataInizioCompetenza, dataFineCompetenza) Then
            AddOn.StatusBarMsg(ServiziDocumento.MessaggioValidazione, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            esito = False
            Return esito
        End If

        ' The contract check uses the document's object type together with the contract number; on
        ' failure the cursor moves to the contract field.
        If Not ServiziDocumento.ValidaContrattoLeasing(Me._Doc.DocObjectCode, txtNumeroContrattoLeasing.Value) Then
            AddOn.StatusBarMsg(ServiziDocumento.MessaggioValidazione, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtNumeroContrattoLeasing.Active = True
            esito = False
            Return esito
        End If


        esito = True
        Return esito
    End Function

    ''' <summary>
    ''' Inserimento dei dati nei corrispondenti elementi User Defined
    ''' </summary>
    Private Sub Salva()

        FormToEntity()

    End Sub

    ''' <summary>
    ''' Writes the form values back to the document's current line only; the document is not saved
    ''' to the database here.
    ''' </summary>
    Private Sub FormToEntity()

        _Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RateoRisc").Value = AddOn.GetUdsValue(Form, UID_chkRateo)
        ' Dates are converted by AddOn.StringToB1NullDate instead of being assigned as text.
        _Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataIni").Value = AddOn.StringToB1NullDate(Me.txtDataInizioCompetenza.String)
        _Doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataFin").Value = AddOn.StringToB1NullDate(Me.txtDataFineCompetenza.String)
        _Doc.Lines.UserFields.Fields.Item("U_BRABENEX_ConLeasing").Value = Me.txtNumeroContrattoLeasing.String
        _Doc.Lines.UserFields.Fields.Item("U_BRABENEX_IncLeasing").Value = AddOn.GetUdsValue(Form, UID_chkIncludiInProspettoLeasing)

    End Sub

#End Region

#Region "Chiudi maschera"

    Public Sub Close()

        Me.Form.Close()

    End Sub

#End Region

End Class
