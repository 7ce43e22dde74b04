' Adds a context-menu entry to an SAP Business One form that shows the journal entries recorded
' for accruals and deferrals of the loaded record. The form data handler keeps the type and key of
' the last record loaded. A before-action right-click on the form background, in update or OK
' mode, adds the entry under menu "1280", and the after-action phase or an error removes it.
' Choosing the entry asks ServiziRateiRisconti for the journal entries of the current object and
' lists them in frmElencoPrimeNote, or shows a warning when there are none.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Partial Public Class CatchVisualizzaPrimeNoteRateiRisconti

#Region "Variabili locali"

    Private Form As SAPbouiCOM.Form

#End Region

#Region "Funzioni private"

    ''' <summary>
    ''' ObjType and ObjKey are set only by a successful data load, so the menu always acts on the
    ''' last record loaded into the form.
    ''' </summary>
    Private FormUniqueID As String
    Private ObjType As String
    Private ObjKey As String

#End Region

#Region "Costruttori"

    Public Sub New(formUID As String)
        Try
            FormUniqueID = formUID
            Form = AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Funzioni Private"

    ''' <summary>
    ''' Steps run in this order inside the constructor's freeze.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetHandlers()
    End Sub

    Private Sub SetControls()
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    ''' <summary>
    ''' After-action unload for this form detaches the handlers.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID <> FormUniqueID OrElse pVal.BeforeAction Then Exit Sub
        Select Case pVal.EventType
            Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                RemoveHandlers()
        End Select
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso Not BusinessObjectInfo.BeforeAction AndAlso BusinessObjectInfo.ActionSuccess Then
            Select Case BusinessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    ' ObjectKey is the key in XML form. GetCurrentObjectId parses it according to
                    ' ObjType.
                    ObjType = BusinessObjectInfo.Type
                    ObjKey = BusinessObjectInfo.ObjectKey
            End Select
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID <> FormUniqueID Then Exit Sub
        Try
            If eventInfo.BeforeAction Then
                ' An empty ItemUID means the click was on the form itself and not on an item. Add
                ' and find modes do not add the entry.
                If (Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE Or Form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE) AndAlso eventInfo.BeforeAction AndAlso eventInfo.ItemUID = "" Then
                    CreaMenuContestuale()
                End If
            Else
                ' Every after-action right-click on this form removes the entry, so it exists only
                ' between the two phases.
                RimuoviMenuContestuale()
            End If
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
            ' Also removes the entry after an error, so a half-built menu is not left behind.
            RimuoviMenuContestuale()
        End Try
    End Sub

    Private Sub CreaMenuContestuale()
        ' Position -1 is passed, along with the add-on's icon path.
        AddOn.AggiungiMenu(AddOn.sboApp.Menus.Item("1280"), mdlCostantiUtente.UID_MY_MENU_VISUALIZZA_PN_RATEO_RISCONTO, "Visualizza prime note di rateo o risconto", SAPbouiCOM.BoMenuType.mt_STRING, -1, UIContext.PathIconaRing)
    End Sub

    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_VISUALIZZA_PN_RATEO_RISCONTO)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Runs only after the action, and only when this form is selected.
            If Not Form.Selected OrElse pVal.BeforeAction Then Exit Sub
            Select Case pVal.MenuUID
                Case UID_MY_MENU_VISUALIZZA_PN_RATEO_RISCONTO
                    AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    VisualizzaPrimeNote()
            End Select
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    Private Sub VisualizzaPrimeNote()
        Dim primeNote = ServiziRateiRisconti.GetPrimeNoteGenerate(ObjType, GetCurrentObjectId)
        Dim formatted = primeNote.Count
        ' An empty result gives only a status-bar warning, and no list form opens.
        If formatted = 0 Then
            AddOn.StatusBarMsg("Non è stata trovata nessuna prima nota.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Exit Sub
        End If
        Dim frmElenco As New frmElencoPrimeNote("Prime note ratei/risconti", primeNote)
        frmElenco.Show()
    End Sub

    ''' <summary>
    ''' For journal entries the XML key holds the entry number. For other objects it holds the
    ''' document entry.
    ''' </summary>
    Private Function GetCurrentObjectId() As Integer
        If ObjType = CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString Then
            Return GetPrimaNotaJdtNumFromXml(ObjKey)
        Else
            Return GetDocumentEntryFromXml(ObjKey)
        End If
    End Function

#End Region

End Class
