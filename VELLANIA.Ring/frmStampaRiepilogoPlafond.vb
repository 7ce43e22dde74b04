' Shows a dialog that prints the plafond summary report for one year chosen from a combo. The
' constructor creates the form from an embedded XML resource, registers the event filter and
' handlers, and fills the year combo from ServiziStampeFiscali. Pressing OK checks that a year is
' chosen, asks ServiziPlafond for that year's report and opens a preview whose PDF option is read
' from RingParams. Unloading the form removes the filter and handlers.
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Partial Public Class frmStampaRiepilogoPlafond

    ''' <summary>
    ''' Shared by form creation and by event-filter registration and removal.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_STAMPA_RIEPILOGO_PLAFOND
    Private UID_cboAnno As String = "cboAnno"
    Private UID_cmdOk As String = "cmdOk"

    Private cboAnno As SAPbouiCOM.ComboBox

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Lets the event handler ignore events from other copies of this form type.
    ''' </summary>
    Private FormUniqueID As String

#Region "Costruttore"

    ''' <summary>
    ''' If setup throws after the form exists, the form is unfrozen before the error is handled. The
    ''' exception is always logged, and every exception except a COMException with error code -10 is
    ''' also shown in a message box.
    ''' </summary>
    Public Sub New()
        Try
            CreateForm()

            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()

            Form.Freeze(False)

            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            If Form IsNot Nothing Then
                Form.Freeze(False)
            End If
            If Not TypeOf (ex) Is COMException OrElse Not CType(ex, COMException).ErrorCode = -10 Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()), 1, "Ok", "", "")
            End If
        End Try
    End Sub

#End Region

#Region "Gestione Form"

    Private Sub CreateForm()
        Dim oCreationPackage As SAPbouiCOM.FormCreationParams
        oCreationPackage = CType(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
        oCreationPackage.FormType = FORM_TYPE
        oCreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.StampaRiepilogoPlafond)
        oCreationPackage.UniqueID = GenerateFormUID()

        Form = sboApp.Forms.AddEx(oCreationPackage)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' SetControls must run before LoadCombo, which fills cboAnno through the reference SetControls
    ''' obtains.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        LoadCombo()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        cboAnno = Form.Items.Item(UID_cboAnno).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub


    ''' <summary>
    ''' Each year is added with the same text as value and description. The first entry is selected
    ''' when the list is not empty; with no years nothing is selected, and ControllaDati then blocks
    ''' printing.
    ''' </summary>
    Private Sub LoadCombo()
        Dim anni As IList(Of Integer) = Ring.Servizi.ServiziStampeFiscali.GetAnniDichiarazione()

        For Each anno As Integer In anni
            cboAnno.ValidValues.Add(anno, anno)
        Next

        If anni.Count > 0 Then
            cboAnno.Select(0, SAPbouiCOM.BoSearchKey.psk_Index)
        End If

    End Sub

#End Region

#Region "Gestione eventi"

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only after-action events of this form instance are handled.
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdOk
                            Manage_cmdOK_Click()
                    End Select
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' The form is frozen while the report is built. Errors are logged and shown, and Finally
    ''' always unfreezes the form.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        If ControllaDati() Then
            Try
                Form.Freeze(True)
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Stampa()
                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message, 1, "Ok", "", "")
            Finally
                Form.Freeze(False)
            End Try
        End If
    End Sub

    Private Function ControllaDati() As Boolean
        ' Selected is Nothing when no year is chosen, for example when LoadCombo found no years.
        If cboAnno.Selected Is Nothing Then
            StatusBarMsg("Selezionare l'anno.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Return True
    End Function

    Private Sub Stampa()
        ' The combo stores the year as text, so CInt turns the selected value back into the
        ' Integer the service expects.
        Dim rpt As ReportDocument = Ring.Servizi.ServiziPlafond.GetReportRiepilogo(CInt(cboAnno.Selected.Value))

        StampaRegistro(rpt, "Riepilogo plafond")
    End Sub

    Private Sub StampaRegistro(rpt As ReportDocument, titolo As String)
        UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo, RingParams.StampeFiscali.AnteprimaDiStampaInPDF)
    End Sub

#End Region

#Region "Fine Programma"

    ''' <summary>
    ''' Closing raises the unload event, and the event handler responds by removing the filter and
    ''' handlers.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class
