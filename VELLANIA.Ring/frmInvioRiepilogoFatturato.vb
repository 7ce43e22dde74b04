' Collects a subject, a body and a Ccn text and hands them, with the list of BO.Documento passed
' to the constructor, to ServiziInvioRiepilogoFatturato.InviaRiepilogoFatturato to send the
' e-mails. The constructor creates the form, binds the three edit texts to user data sources and
' prefills them from RingParams.InvioRiepilogoFatturato. On OK, ControllaDati checks the inputs
' and the user must confirm before sending; the form closes only when the send call returns
' without error.
Imports VELLANIA.Common

Partial Public Class frmInvioRiepilogoFatturato

#Region "Costanti"

    '---UID Controlli
    Private Const UID_txtOggetto As String = "txtOggetto"
    Private Const UID_txtCorpo As String = "txtCorpo"
    Private Const UID_txtCcn As String = "txtCcn"
    Private Const UID_cmdOK As String = "cmdOK"

    '---Tipo della form
    Private FORM_TYPE As String = String.Format("{0}_InvioRiepilogoFatturato", "BRABENEX")

#End Region

#Region "Variabili"

    Private txtOggetto As SAPbouiCOM.EditText
    Private txtCorpo As SAPbouiCOM.EditText
    Private txtCcn As SAPbouiCOM.EditText

    '---Form attiva o collegata
    Private Form As SAPbouiCOM.Form

    '---Uid della form
    Private FormUniqueID As String

    '---Lista Doc
    Private _ListaDoc As List(Of BO.Documento)

#End Region

#Region "Proprietà"

#End Region

#Region "Metodi pubblici"

    Public Sub New(listaDoc As List(Of BO.Documento))
        ' The list is only stored here and passed unchanged to the send call.
        _ListaDoc = listaDoc
        Try
            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString), 1, "Ok")
        End Try
    End Sub

    ''' <summary>
    ''' Crea la form
    ''' </summary>
    Private Sub CreateForm()
        Dim oCreationPackage As SAPbouiCOM.FormCreationParams
        oCreationPackage = CType(AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
        oCreationPackage.FormType = FORM_TYPE
        oCreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.InvioRiepilogoFatturato)
        oCreationPackage.UniqueID = AddOn.GenerateFormUID()
        Form = AddOn.sboApp.Forms.AddEx(oCreationPackage)
    End Sub

    ''' <summary>
    ''' Mostra la form
    ''' </summary>
    Public Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
        End If
    End Sub

#End Region

#Region "Metodi privati"

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        ' SetData runs after the controls are fetched and bound, so the fields open with the texts
        ' stored in RingParams.
        SetData()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
    End Sub

    Private Sub SetData()
        txtOggetto.Value = RingParams.InvioRiepilogoFatturato.OggettoMail
        txtCorpo.Value = RingParams.InvioRiepilogoFatturato.CorpoMail
        txtCcn.Value = RingParams.InvioRiepilogoFatturato.Ccn
    End Sub

    Private Sub SetControls()
        txtOggetto = CType(Me.Form.Items.Item(UID_txtOggetto).Specific, SAPbouiCOM.EditText)
        txtCorpo = CType(Me.Form.Items.Item(UID_txtCorpo).Specific, SAPbouiCOM.EditText)
        txtCcn = CType(Me.Form.Items.Item(UID_txtCcn).Specific, SAPbouiCOM.EditText)
    End Sub

    Private Sub SetUDSAndBind()
        ' Subject and Ccn are bound to short-text sources with 100 as an extra argument, the body
        ' to a long-text source.
        AddOn.AddUDSAndBind(Form, UID_txtOggetto, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(Form, UID_txtCorpo, "UDS_2", SAPbouiCOM.BoDataType.dt_LONG_TEXT)
        AddOn.AddUDSAndBind(Form, UID_txtCcn, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
    End Sub

#End Region

#Region "Eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only after-action events of this form are handled, so sending starts once the press has
        ' completed.
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.ItemUID
                Case UID_cmdOK
                    Manage_OK_Click()
            End Select

            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
            End Select
        End If
    End Sub

    Private Sub Manage_OK_Click()
        If ControllaDati() Then
            ' MessageBox returns the 1-based index of the pressed button, so 1 means Si; any other
            ' answer leaves the form open and sends nothing.
            If AddOn.sboApp.MessageBox("Confermi l'invio delle e-mail?", 2, "Si", "No", "") = 1 Then
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                Try
                    ' The current edit-text values are sent, not the parameter defaults; on
                    ' success the form closes, on an exception it stays open with the texts intact
                    ' so the user can retry.
                    ServiziInvioRiepilogoFatturato.InviaRiepilogoFatturato(_ListaDoc, txtOggetto.Value, txtCorpo.Value, txtCcn.Value)
                    AddOn.StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                    Close()
                Catch ex As Exception
                    AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Common.Servizi.ServiziLog.LogException(ex)
                    AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks run in the order subject, body, attachment-attribute parameter and stop at the first
    ''' failure; the first two move the cursor to the empty field, and whitespace-only text counts
    ''' as empty. Ccn is not checked.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        If txtOggetto.Value.Trim = "" Then
            AddOn.StatusBarMsg("Inserire l'oggetto dell'e-mail.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtOggetto.Active = True
            Return False
        ElseIf txtCorpo.Value.Trim() = "" Then
            AddOn.StatusBarMsg("Inserire il corpo dell'e-mail.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtCorpo.Active = True
            Return False
        ElseIf RingParams.InvioRiepilogoFatturato.CodiceAttributo = "" Then
            AddOn.StatusBarMsg("Per procedere è necessario impostare nei parametri l'attributo per gli allegati.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub Close()
        Form.Close()
    End Sub
#End Region


End Class
