Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi

<System.Obsolete()> _
Partial Public NotInheritable Class CatchAutorizzazioniAggiuntiveDocumenti

#Region "Costanti"


#End Region

#Region "Private"

    ''' <summary>
    ''' The form this instance watches, looked up once in the constructor from the unique ID it was
    ''' given.
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Every event handler compares the incoming form ID with this value, so events raised by other
    ''' open forms are ignored.
    ''' </summary>
    Private FormUniqueID As String

#End Region

    Public Sub New(ByVal formUID As String)
        Try
            FormUniqueID = formUID
            Form = sboApp.Forms.Item(FormUniqueID)
            ' The form is frozen while setup runs so the changes are not redrawn one by one. An
            ' exception is logged and shown in a message box instead of being passed to the
            ' caller.
            Form.Freeze(True)
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." + ex.ToString)
        End Try
    End Sub

#Region "Form"

    ''' <summary>
    ''' Controls and bindings are prepared first, and event filters are registered last.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
    End Sub

    Private Sub SetControls()

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

#End Region

#Region "Eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            ' Only after-action events are handled here, so the unload is acted on once it has
            ' already happened.
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    ' Removes the event filters this instance registered, so it stops receiving
                    ' events once its form is gone.
                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                End Select
            End If
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            ' Only the before-action pass is examined, and after-action data events for this form
            ' pass through untouched.
            If BusinessObjectInfo.BeforeAction Then
                Select Case BusinessObjectInfo.EventType
                    ' The check runs before the add, so setting BubbleEvent to False stops the
                    ' document from being written.
                    Case BoEventTypes.et_FORM_DATA_ADD
                        ' The two type checks are independent. A document type matches at most one
                        ' of them, and any other type is added without a permission check.
                        If BusinessObjectInfo.Type = ObjectType.oPurchaseInvoices Then
                            If Not AbilitatoCreazioneFatturaEntrata() Then
                                BubbleEvent = False
                                sboApp.MessageBox("Utente non abilitato alla creazione di una fattura in entrata.")
                            End If
                        End If
                        If BusinessObjectInfo.Type = ObjectType.oInvoices Then
                            If Not AbilitatoCreazioneFatturaVendita() Then
                                BubbleEvent = False
                                sboApp.MessageBox("Utente non abilitato alla creazione di una fattura di vendita.")
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    Private Function AbilitatoCreazioneFatturaEntrata() As Boolean
        ' Only full permission allows creation. Any lesser level refuses.
        If ServiziUsers.GetLoggedUserPermission(UID_MY_AUTOR_CREA_FATTURE_ENTRATA) = BoPermission.boper_Full Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function AbilitatoCreazioneFatturaVendita() As Boolean
        ' Same rule as the purchase invoice check, applied to the sales invoice permission.
        If ServiziUsers.GetLoggedUserPermission(UID_MY_AUTOR_CREA_FATTURE_VENDITA) = BoPermission.boper_Full Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Right-click and menu events reach this instance but lead to no action.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As ContextMenuInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As MenuEvent, ByRef BubbleEvent As Boolean)

    End Sub

#End Region

#Region "Overridden"

#End Region
End Class
