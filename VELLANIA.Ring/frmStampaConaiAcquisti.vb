' Asks for a date range on a form and prints the CONAI purchases report for it. The constructor
' creates the form from the StampaConaiAcquisti resource. SetForm binds both date fields to date
' user data sources and attaches the event filters and handlers. SBO_Application_ItemEvent sends
' the cmdOk press to Manage_cmdOK_Click, which runs ControllaDati and then Stampa. Stampa gets the
' report from ServiziConai and shows it through ServiziAnteprimaStampa. Unloading the form removes
' the filters and handlers.
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Localization
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports SAPbouiCOM

Partial Public Class frmStampaConaiAcquisti

    Private FORM_TYPE As String = FORM_TYPE_STAMPA_CONAI_ACQUISTI

    Private Const UID_txtDataDa As String = "txtDataDa"
    Private Const UID_txtDataA As String = "txtDataA"
    Private Const UID_cmdOk As String = "cmdOk"

    Private txtDataDa As SAPbouiCOM.EditText
    Private txtDataA As SAPbouiCOM.EditText

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Public Sub New()

        Try
            CreateForm()
            Form.Freeze(True)

            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            ' Every construction error is logged before the COM error-code check decides whether
            ' to show it.
            ServiziLog.LogException(ex)
            ' Unfreezes the form if it was created, so it is not left frozen after a failure in
            ' SetForm.
            If Form IsNot Nothing Then Form.Freeze(False)
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                'Errore ignorato in quanto sembra sia generato anche in condizioni di normale funzionamento
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try

    End Sub

    Private Sub CreateForm()

        Dim creationPackage As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        creationPackage.FormType = FORM_TYPE
        creationPackage.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.StampaConaiAcquisti)
        creationPackage.UniqueID = GenerateFormUID()

        ' No Modality is set here, unlike the DB reset wizard.
        Form = sboApp.Forms.AddEx(creationPackage)

    End Sub

    Public Sub Show()

        If Form IsNot Nothing Then
            UiUtils.CentraForm(Form)
            Form.Visible = True
        End If

    End Sub

    Private Sub SetForm()

        SetUDSAndBind()
        SetControls()
        SetEventFilters()
        AddHandlers()
        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
        ' Form settings are turned off after the two menu entries above are disabled.
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()

        txtDataDa = Form.Items.Item(UID_txtDataDa).Specific
        txtDataA = Form.Items.Item(UID_txtDataA).Specific

    End Sub

    Private Sub SetUDSAndBind()

        ' Date data sources let the fields hold dates, while .String returns the displayed text
        ' that Stampa parses.
        AddUDSAndBind(Form, UID_txtDataDa, "UDS_2", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_txtDataA, "UDS_3", SAPbouiCOM.BoDataType.dt_DATE)

    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID = FormUniqueID Then
            ' Nothing is handled before the action, so BubbleEvent is never cleared and no event
            ' is cancelled.
            If pVal.BeforeAction Then

            Else
                Select Case pVal.EventType

                    Case BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_cmdOk
                                Manage_cmdOK_Click()
                        End Select

                    ' Unlike the DB reset wizard, no event is raised to the caller on unload.
                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()

                    Case Else

                End Select
            End If
        End If

    End Sub

#Region "Controls Handlers"

    ''' <summary>
    ''' Nothing is printed unless both dates are filled. The form stays frozen while the report is
    ''' built, and Finally unfreezes it even when Stampa throws, after the error is logged and
    ''' shown.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()

        If ControllaDati() Then
            Try
                Form.Freeze(True)

                StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                Stampa()

            Catch ex As Exception
                StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message)
            Finally
                Form.Freeze(False)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Stops at the first empty field, reports it and puts focus there. The end date is checked
    ''' only once the start date is present.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        If txtDataDa.String = "" Then
            StatusBarMsg("Indicare la data di registrazione iniziale.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataDa.Active = True
            Return False
        End If


        If txtDataA.String = "" Then
            StatusBarMsg("Indicare la data di registrazione finale.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataA.Active = True
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Converts both date strings with StringToDate and asks ServiziConai for the report.
    ''' </summary>
    Private Sub Stampa()

        Dim Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtDa As Date
        Dim dtA As Date

        dtDa = StringToDate(txtDataDa.String)

        dtA = StringToDate(txtDataA.String)

        Report = ServiziConai.GetReportConaiAcquisti(dtDa, dtA)

        ' A Nothing report is treated as no matching data: a warning is shown and no preview or
        ' success message appears.
        If Report Is Nothing Then
            StatusBarMsg("Dati non disponibili. Modificare e reinserire i criteri di selezione.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Exit Sub
        End If

        ' The RingParams setting for fiscal prints decides whether the preview is shown as PDF.
        ServiziAnteprimaStampa.MostraReport(Report, "CONAI acquisti", RingParams.StampeFiscali.AnteprimaDiStampaInPDF)

        StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

    End Sub

#End Region

    Public Sub Close()

        Form.Close()

    End Sub

End Class
