' Builds and runs an SAP Business One UI form for maintaining rows of the user table
' @BRABENEX_RINGATTRALL, with a code box and a description box bound to its Code and Name columns.
' The constructor creates the form from embedded XML and calls SetForm, which fetches the
' controls, binds the data, sets event filters, adds handlers and sets browsing, in that order.
' The menu, item and form-data handlers act only on this instance, recognised by FormUniqueID or
' by Form.Selected. On add the code is generated from the table's current maximum. On delete the
' row is refused if attachments still use it. On unload the filters and handlers are removed.
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common

''' <summary>
''' Form de attributi degli allegati.
''' </summary>
Partial Public Class frmAttributiAllegato

#Region "Dichiarazioni"

    ''' <summary>
    ''' TABLE_NAME names the DBDataSource used by the data events, and UDO_ID, the same name without
    ''' the @ prefix, becomes the form's object type.
    ''' </summary>
    Private TABLE_NAME As String = "@BRABENEX_RINGATTRALL"
    Private FORM_TYPE As String = FORM_TYPE_ATTRIBUTI_ALLEGATO
    Private UDO_ID As String = "BRABENEX_RINGATTRALL"

    'Costanti
    Private Const UID_txtCodice As String = "txtCodice"
    Private Const UID_txtDescrizione As String = "txtDescriz"

    'Controlli
    Private txtCodice As SAPbouiCOM.EditText
    Private txtDescrizione As SAPbouiCOM.EditText

    'Form
    Private Form As SAPbouiCOM.Form

    'Altro
    Private FormUniqueID As String

#End Region

#Region "Gestione Form"

    ''' <summary>
    ''' Freeze stops redraws while SetForm changes the form. Every failure is logged. The message
    ''' box is skipped only for a COMException whose ErrorCode is -10. If AddEx itself throws, Form
    ''' stays Nothing, and Show allows for that.
    ''' </summary>
    Public Sub New()
        Try
            Dim oCreationParams As SAPbouiCOM.FormCreationParams
            oCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
            oCreationParams.FormType = FORM_TYPE
            oCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.AttributiAllegato)
            oCreationParams.UniqueID = AddOn.GenerateFormUID
            oCreationParams.ObjectType = UDO_ID
            Form = sboApp.Forms.AddEx(oCreationParams)

            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)

            If Not (TypeOf (ex) Is System.Runtime.InteropServices.COMException) OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' SetControls must run before the handlers are added because the event code reads txtCodice
    ''' and txtDescrizione. BrowseBy on the code item lets record navigation locate rows by Code.
    ''' </summary>
    Private Sub SetForm()

        Form.EnableMenu("6913", False)
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetBrowser()

    End Sub

    Private Sub SetControls()
        txtCodice = DirectCast(Form.Items.Item(UID_txtCodice).Specific, SAPbouiCOM.EditText)
        txtDescrizione = DirectCast(Form.Items.Item(UID_txtDescrizione).Specific, SAPbouiCOM.EditText)
    End Sub

    Private Sub SetUDSAndBind()
        AddUDSAndBind(Form, UID_txtCodice, TABLE_NAME, "Code")
        AddUDSAndBind(Form, UID_txtDescrizione, TABLE_NAME, "Name")
    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetBrowser()
        Form.DataBrowser.BrowseBy = UID_txtCodice
    End Sub

    ''' <summary>
    ''' Form.Select makes this form the active one, so setting Active moves focus inside it. When
    ''' disabling, focus moves to the description first, so the code box is not the focused item at
    ''' the moment it is disabled.
    ''' </summary>
    Private Sub AbilitaCasellaCodice(ByVal enable As Boolean)
        Form.Select()

        If enable Then
            Form.Items.Item(UID_txtCodice).Enabled = True
            txtCodice.Active = True
        Else
            txtDescrizione.Active = True   'Sposta il focus sulla descrizione
            Form.Items.Item(UID_txtCodice).Enabled = False
        End If

    End Sub

#End Region

#Region "Eventi"

    ''' <summary>
    ''' Runs after the menu action and only while this form is selected. Menu 1282 locks the code
    ''' box, and 1281 and 1283 unlock it and give it focus.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

        If Form.Selected AndAlso Not pVal.BeforeAction Then
            Select Case pVal.MenuUID
                Case "1282"
                    AbilitaCasellaCodice(False)

                Case "1281", "1283"
                    AbilitaCasellaCodice(True)

            End Select
        End If

    End Sub

    ''' <summary>
    ''' The after-action unload is the only place where the filters and handlers set up in SetForm
    ''' are removed, so the form stops receiving application events from then on.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then

            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()
            End Select

        End If
    End Sub

    Private Function ControllaDati() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Every case runs before the action is carried out. Values written to the data source here are
    ''' therefore the ones saved, and setting BubbleEvent = False cancels the operation.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso BusinessObjectInfo.BeforeAction Then
            Select Case BusinessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    AbilitaCasellaCodice(False)

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                    If Not ControllaDati() Then
                        Exit Sub
                    End If

                    ' Example: if the highest existing code is 41, the new code is 42, formatted
                    ' as 00000042. Numbers longer than eight digits are printed in full.
                    txtCodice.Value = (UserTableDM.GetMaxCodiceUT(TABLE_NAME) + 1).ToString("00000000")
                    Form.DataSources.DBDataSources.Item(TABLE_NAME).SetValue("Code", 0, txtCodice.Value)
                    Form.DataSources.DBDataSources.Item(TABLE_NAME).SetValue("Name", 0, txtDescrizione.Value)
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                    Form.DataSources.DBDataSources.Item(TABLE_NAME).SetValue("Name", 0, txtDescrizione.Value)

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                    ' The check uses the code shown in the box. BubbleEvent = False stops the
                    ' delete, and the message box tells the user why.
                    If ArchiviazioneDM.IsAttributoUsato(txtCodice.Value) Then
                        BubbleEvent = False
                        sboApp.MessageBox("Eliminazione impossibile: l'attributo è associato a degli allegati.")
                    End If

                Case Else


            End Select
        End If

    End Sub

#End Region

#Region "Chiudere"

    ''' <summary>
    ''' Closing the form leads to the unload item event handled above, which does the cleanup.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class
