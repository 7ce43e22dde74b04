Imports VELLANIA.Common

Partial Public Class frmGestPagUscita
    ''' <summary>
    ''' Item UID of the document matrix; SetControls reads it into Mtx, and the item event matches
    ''' pVal.ItemUID against it.
    ''' </summary>
    Private Const UID_mtxDoc As String = "20"

    Private Mtx As SAPbouiCOM.Matrix

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Column UIDs read on the clicked row: DocEntry gives the invoice key, Sel is the checkbox
    ''' being ticked, and ObjType decides whether the row is looked up at all.
    ''' </summary>
    Private UID_ColDocEntry As String = "0"
    Private UID_ColSel As String = "10000127"
    Private UID_ColObjType As String = "45"

#Region "Costruttore"

    ''' <summary>
    ''' Binds to a form that is already open, found by its UID. The form is frozen while controls
    ''' and event filters are set up so the user sees no partial redraw. Any exception is logged and
    ''' shown in a message box.
    ''' </summary>
    Public Sub New(ByVal formUID As String)

        Try

            FormUniqueID = formUID

            Form = AddOn.sboApp.Forms.Item(FormUniqueID)

            Form.Freeze(True)

            SetForm()

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
        End Try

    End Sub

    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()

        ' Paired with RemoveFilters, which the item event calls when this form unloads.
        SetEventFilters()

    End Sub

    Private Sub SetControls()

        ' Cached once, so every item event reads cells through this same matrix object; it must be
        ' set before events for this form are handled.
        Mtx = Form.Items.Item(UID_mtxDoc).Specific

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

#End Region

#Region "Eventi"

    ''' <summary>
    ''' Handles events only for this form's UID. Before an action, it can veto a tick on a
    ''' payment-blocked purchase invoice. After an action, it detaches the filters when the form
    ''' unloads.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID = FormUniqueID Then

            ' Checked before the action so that setting BubbleEvent to False stops the tick from
            ' being applied.
            If pVal.BeforeAction Then

                Select Case pVal.ItemUID

                    Case UID_mtxDoc

                        ' Row 0 is the column title; data rows start at 1.
                        If pVal.Row > 0 Then

                            Select Case pVal.ColUID

                                Case UID_ColSel

                                    ' Only a tick being added is checked; removing a tick is
                                    ' always allowed.
                                    If Not DirectCast(Mtx.Columns.Item(UID_ColSel).Cells.Item(pVal.Row).Specific, SAPbouiCOM.CheckBox).Checked Then

                                        Select Case DirectCast(Mtx.Columns.Item(UID_ColObjType).Cells.Item(pVal.Row).Specific, SAPbouiCOM.EditText).Value

                                            ' Only rows whose object type matches the purchase
                                            ' invoice type, compared as text, are looked up.
                                            Case CInt(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices).ToString()

                                                ' The cell text is converted to an Integer to use as
                                                ' the key for GetByKey.
                                                Dim DocEntry = CType(DirectCast(Mtx.Columns.Item(UID_ColDocEntry).Cells.Item(pVal.Row).Specific, SAPbouiCOM.EditText).Value, Integer)

                                                ' A fresh invoice object is created for each checked
                                                ' click, so there is no state left over from earlier
                                                ' rows.
                                                Dim docs As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)

                                                ' If the invoice cannot be loaded, the selection
                                                ' goes ahead.
                                                If docs.GetByKey(DocEntry) Then

                                                    ' A payment-blocked invoice cancels the tick and
                                                    ' leaves the row unselected.
                                                    If docs.PaymentBlock = SAPbobsCOM.BoYesNoEnum.tYES Then

                                                        ' Setting this in the before-action phase cancels
                                                        ' the click, so the checkbox keeps its unticked
                                                        ' state; Exit Sub skips the rest of the handler.
                                                        BubbleEvent = False
                                                        AddOn.StatusBarMsg("La fattura selezionata risulta bloccata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                                                        Exit Sub

                                                    End If

                                                End If

                                        End Select

                                    End If

                            End Select

                        End If

                End Select

            Else

                ' After-action branch: no row check happens here, only the form lifecycle.
                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        ' Filters are removed only when this form unloads.
                        RemoveFilters()

                End Select

            End If

        End If

    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

    End Sub

#End Region

#Region "Metodi di Utility"

#End Region

#Region "Eventi Menu"

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

    End Sub

#End Region

End Class
