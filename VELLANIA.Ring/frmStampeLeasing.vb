' Collects a contract number, a reference date and three flags. It then opens preview reports for
' the art. 2427 and OIC leasing prospectuses. The constructor builds the form from the
' StampeLeasing resource and binds each input to a user data source. It registers an all-events
' filter and handlers, and attaches a choose-from-list to the contract field. The OK button first
' validates the inputs, then freezes the form and runs the checked reports in order. It reports
' progress in the status bar and always unfreezes the form. On unload the filters and handlers are
' removed. A choose-from-list pick writes the chosen contract number into the field's data source.
Imports System.Runtime.InteropServices
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.ServiziContrattoLeasing


Partial Friend Class frmStampeLeasing


    Private FORM_TYPE As String = String.Format("{0}_StampeLeasing", "BRABENEX")

    ''' <summary>
    ''' These UIDs must match the items and the choose-from-list defined in the StampeLeasing XML
    ''' resource.
    ''' </summary>
    Private Const UID_txtNumeroContratto As String = "3"
    Private Const UID_txtAllaData As String = "5"
    Private Const UID_chkArt2427 As String = "7"
    Private Const UID_chkOIC As String = "10"
    Private Const UID_chkIncludiConclusi As String = "1000001"
    Private Const UID_CflContratto As String = "CFL_CONLEA"
    Private Const UID_cmdOk As String = "cmdOk"

    Private txtNumeroContratto As SAPbouiCOM.EditText
    Private txtAllaData As SAPbouiCOM.EditText
    Private chkArt2427 As SAPbouiCOM.CheckBox
    Private chkOIC As SAPbouiCOM.CheckBox
    Private chkIncludiConclusi As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String


    Public Sub New()

        Try
            CreateForm()

            Form.Freeze(True)

            FormUniqueID = Form.UniqueID

            SetForm()

            SetPickers()

            Form.Freeze(False)

            ' Clears any message left in the status bar by earlier steps.
            StatusBarMsg("")

        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' Every exception is logged. A COMException whose ErrorCode is -10 is kept out of the
            ' message box, while any other error is shown to the user.
            If Not (TypeOf ex Is COMException AndAlso DirectCast(ex, COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim frmParams As SAPbouiCOM.FormCreationParams = DirectCast(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)

        frmParams.FormType = FORM_TYPE
        frmParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.StampeLeasing)
        frmParams.UniqueID = GenerateFormUID()

        Form = sboApp.Forms.AddEx(frmParams)
    End Sub

    Public Sub Show()
        If Not Form Is Nothing Then
            ' The form is centred before it becomes visible, so it never appears at its default
            ' position.
            UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    Private Sub SetForm()
        SetUDSAndBind()

        SetControls()

        SetEventFilters()

        ' Paired with RemoveHandlers on form unload.
        AddHandlers()

        SetPickers()

        Form.Settings.Enabled = False
    End Sub

    Private Sub SetPickers()

        ' The alias tells the list which field identifies the picked contract. The event handler
        ' also copies that field explicitly.
        txtNumeroContratto.ChooseFromListUID = UID_CflContratto
        txtNumeroContratto.ChooseFromListAlias = "U_NumContratto"
    End Sub

    Private Sub SetControls()
        txtNumeroContratto = Form.Items.Item(UID_txtNumeroContratto).Specific
        txtAllaData = Form.Items.Item(UID_txtAllaData).Specific
        chkArt2427 = Form.Items.Item(UID_chkArt2427).Specific
        chkOIC = Form.Items.Item(UID_chkOIC).Specific
        chkIncludiConclusi = Form.Items.Item(UID_chkIncludiConclusi).Specific
    End Sub

    Private Sub SetUDSAndBind()
        ' Each input gets its own user data source, so values are read and written through the
        ' bound source. The contract number is limited to 30 characters, and each checkbox uses a
        ' 1-character text source.
        AddUDSAndBind(Form, UID_txtNumeroContratto, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 30)
        AddUDSAndBind(Form, UID_txtAllaData, "UDS_2", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_chkArt2427, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkOIC, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkIncludiConclusi, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SetEventFilters()
        ' Registered by form type for all events, and withdrawn through RemoveFilters on unload.
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            ' Only after-action events are handled, so no event here is ever cancelled through
            ' BubbleEvent.
            If pVal.BeforeAction = False Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOk
                                Manage_cmdOK_Click()

                        End Select

                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()

                    Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                        Dim oCFLEvento = CType(pVal, SAPbouiCOM.ChooseFromListEvent)
                        ' SelectedObjects is Nothing when the list closes without a choice. In
                        ' that case the contract field is left as it was.
                        If oCFLEvento.BeforeAction = False AndAlso Not oCFLEvento.SelectedObjects Is Nothing Then
                            Select Case oCFLEvento.ChooseFromListUID
                                Case UID_CflContratto
                                    ' Only the first selected row (index 0) is used. Writing
                                    ' through the data source makes the bound field show the
                                    ' chosen number.
                                    SetUdsValue(Form, UID_txtNumeroContratto, oCFLEvento.SelectedObjects.GetValue("U_NumContratto", 0).ToString)
                            End Select
                        End If

                End Select
            End If
        End If
    End Sub

    Private Sub Manage_cmdOK_Click()

        Try
            If ControllaDati() Then
                Form.Freeze(True)

                ' A long warning message stays visible while the reports are built.
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                Stampa()

                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)
            ServiziLog.LogException(ex)

        Finally
            ' The form is unfrozen on every path, including a failed validation where it was never
            ' frozen.
            Form.Freeze(False)

        End Try

    End Sub

    ''' <summary>
    ''' A date is required and at least one report must be checked, while an empty contract number
    ''' passes through unchanged. For example, with a date filled in and both report boxes
    ''' unchecked, it returns False with a status message.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        If txtAllaData.String = "" Then
            StatusBarMsg("Indicare la data.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtAllaData.Active = True
            Return False

        ElseIf chkArt2427.Checked = False And chkOIC.Checked = False Then
            StatusBarMsg("Selezionare almeno una stampa da elaborare.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False

        End If

        Return True
    End Function

    ''' <summary>
    ''' The art. 2427 report always runs before the OIC one. If the first throws, the second is
    ''' skipped and the error reaches Manage_cmdOK_Click.
    ''' </summary>
    Private Sub Stampa()
        If chkArt2427.Checked Then
            StampaArticolo2427()
        End If

        If chkOIC.Checked Then
            StampaOIC()
        End If
    End Sub

    Private Sub StampaArticolo2427()
        ' The date string is parsed by StringToDate, and the include-concluded flag is passed as
        ' checked. Whether the preview is a PDF is decided by
        ' RingParams.StampeFiscali.AnteprimaDiStampaInPDF.
        ServiziAnteprimaStampa.MostraReport(ServiziContrattoLeasing.ProspettoArticolo2427.GetReport(txtNumeroContratto.String, StringToDate(txtAllaData.String), chkIncludiConclusi.Checked), "Prospetto leasing art. 2427", RingParams.StampeFiscali.AnteprimaDiStampaInPDF)
    End Sub

    Private Sub StampaOIC()
        ' Takes the same inputs and preview setting as StampaArticolo2427, but builds the OIC
        ' prospectus.
        ServiziAnteprimaStampa.MostraReport(ServiziContrattoLeasing.ProspettoOIC.GetReport(txtNumeroContratto.String, StringToDate(txtAllaData.String), chkIncludiConclusi.Checked), "Prospetto leasing OIC", RingParams.StampeFiscali.AnteprimaDiStampaInPDF)
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

End Class
