' Asks the user for a single value in a modal SAP Business One dialog built by taking over a
' message box. The constructor registers event filters and handlers and then opens a message box.
' The first matching form load seen while no form is captured is turned into the input layout by
' UiUtils.SetMsgBoxAsMyModalForm, and SetForm fills in the message, label, default value and
' button caption. Confirm stores the trimmed text and closes the form, while Cancel clears it and
' closes. The unload removes the filters and handlers, and Value returns whatever was last stored.
Namespace UI
    Partial Friend Class frmInputBox

        Private Const FORM_TYPE As String = "0"
        Private Const UID_lblMessage As String = "lblMessage"
        Private Const UID_lblInput As String = "lblInput"
        Private Const UID_txtInput As String = "txtInput"
        Private Const UID_cflInput As String = "cflInput"
        Private Const UID_cmdConferma As String = "cmdConferm"
        Private Const UID_cmdAnnulla As String = "cmdAnnulla"

        Private Form As SAPbouiCOM.Form
        Private FormUniqueID As String
        ''' <summary>
        ''' Always True in this code; it gates the message-box takeover in the item event handler.
        ''' </summary>
        Private Modal As Boolean = True


        Private sFormType As String

        Private lblMessage As SAPbouiCOM.StaticText
        Private lblInput As SAPbouiCOM.StaticText
        Private txtInput As SAPbouiCOM.EditText

        Private cmdConferma As SAPbouiCOM.Button

        Private _Message As String
        Private _Label As String
        Private _Input As String
        Private _DataType As SAPbouiCOM.BoDataType
        ''' <summary>
        ''' Maximum length given to the user data source bound to txtInput.
        ''' </summary>
        Private _Lenght As Integer
        Private _PasswordChar As String
        ''' <summary>
        ''' When not empty, replaces the caption of the confirm button.
        ''' </summary>
        Private _DefaultButton As String

        Public Sub New(ByVal message As String, Optional ByVal label As String = "Valore", Optional ByVal pDefault As String = "", Optional ByVal dataType As SAPbouiCOM.BoDataType = SAPbouiCOM.BoDataType.dt_SHORT_TEXT, Optional ByVal lenght As Integer = 250, Optional ByVal passwordChar As String = "", Optional ByVal defaultButton As String = "")

            _Message = message
            _Label = label
            ' An empty default leaves _Input as Nothing, and SetForm passes that to SetUdsValue.
            If pDefault <> "" Then
                _Input = pDefault
            End If
            _DataType = dataType
            _Lenght = lenght
            _PasswordChar = passwordChar
            _DefaultButton = defaultButton

            ' Filters and handlers must be in place before the message box opens, or its form load
            ' would be missed.
            SetEventFilters()

            AddHandlers()

            ' The message box opened here is caught at its form load in SBO_Application_ItemEvent
            ' and rebuilt as the input form.
            AddOn.sboApp.MessageBox("Modal")

        End Sub

        Public ReadOnly Property Value() As String
            Get
                Return _Input
            End Get
        End Property

        ''' <summary>
        ''' Runs only after Form has been captured; controls are looked up before txtInput is bound,
        ''' all while the form is frozen.
        ''' </summary>
        Private Sub SetForm()
            Form.Freeze(True)

            UiUtils.CentraForm(Form)

            Form.Title = ""

            SetControls()
            SetUDSAndBind()

            lblMessage.Caption = _Message
            lblInput.Caption = _Label

            ' Without a label, the input moves to the left edge and widens to the form width minus
            ' 40, with the CFL button kept just to its right. For example, a 300-wide form gives
            ' the input Left 5 and Width 260, and the button Left 265.
            If _Label = "" Then
                Form.Items.Item(UID_lblInput).Visible = False
                Form.Items.Item(UID_txtInput).Left = 5
                Form.Items.Item(UID_txtInput).Width = Form.Width - 40
                Form.Items.Item(UID_cflInput).Left = Form.Items.Item(UID_txtInput).Left + Form.Items.Item(UID_txtInput).Width
            End If

            SetUdsValue(Form, UID_txtInput, _Input)

            If _DefaultButton <> "" Then
                cmdConferma.Caption = _DefaultButton
            End If

            Form.Freeze(False)

        End Sub

        Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

            ' FormUniqueID starts as Nothing, which VB treats as equal to an empty string, so only
            ' the first matching before-action form load after construction is taken over.
            If Modal And pVal.FormTypeEx = FORM_TYPE And pVal.BeforeAction And pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_LOAD And FormUniqueID = "" Then
                UiUtils.SetMsgBoxAsMyModalForm(sboApp, FormUID, My.Resources.Resources.InputBox)
                Form = sboApp.Forms.Item(FormUID)
                FormUniqueID = FormUID
                SetForm()
                Exit Sub
            End If

            ' Once the input form is known, events from every other form are ignored.
            If pVal.FormUID <> FormUniqueID Then
                Return
            End If

            Select Case pVal.BeforeAction
                Case False
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                            RemoveFilters()
                            RemoveHandlers()

                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                            Select Case pVal.ItemUID
                                Case UID_cmdAnnulla
                                    ' Cancel clears the value, so the caller reads an empty Value.
                                    _Input = ""
                                    Form.Close()
                                Case UID_cmdConferma
                                    Manage_cmdConferma_Click()
                            End Select
                    End Select
            End Select

        End Sub

        Private Sub SetEventFilters()
            AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
        End Sub

        Private Sub RemoveFilters()
            RemoveEventFilters(FORM_TYPE)
        End Sub

        Private Sub SetControls()

            lblMessage = CType(Form.Items.Item(UID_lblMessage).Specific, SAPbouiCOM.StaticText)
            lblInput = CType(Form.Items.Item(UID_lblInput).Specific, SAPbouiCOM.StaticText)
            txtInput = CType(Form.Items.Item(UID_txtInput).Specific, SAPbouiCOM.EditText)

        End Sub

        Private Sub SetUDSAndBind()

            ' Binds txtInput to UDS_1 with the data type and length given to the constructor.
            AddUDSAndBind(Form, UID_txtInput, "UDS_1", _DataType, _Lenght)

        End Sub

        Private Sub Manage_cmdConferma_Click()

            Dim canClose As Boolean = False

            ' The value is trimmed, so input made only of spaces counts as empty and keeps the
            ' form open with an error in the status bar.
            _Input = Trim(txtInput.Value)

            If _Input <> "" Then
                canClose = True
            Else
                StatusBarMsg("Inserire un valore.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            End If

            If canClose Then
                Form.Close()
            End If

        End Sub


    End Class
End Namespace
