' Adds a "Documenti collegati" context menu to a SAP Business One form, to view the records linked
' to the current record or to link a new one. The form-data load event stores the object type and
' XML key of the loaded record. Right-clicking the form background adds the popup under menu 1280
' before the action and removes it afterwards. The menu choices either call
' ServiziDocumentoCollegato to show existing links or open a ChooseFromListHelper. That helper's
' events supply a filter, create the link for the chosen record, and are detached when the list
' closes.
Imports VELLANIA.Common

Partial Public Class CatchDocumentiCollegati

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    ''' <summary>
    ''' Set only by a successful data load, so it stays Nothing until a record has been loaded;
    ''' ObjKey holds the XML key that GetCurrentObjectId parses.
    ''' </summary>
    Private ObjType As String
    Private ObjKey As String

    Sub New(ByVal formUID As String)
        Try
            Me.FormUniqueID = formUID

            Me.Form = AddOn.sboApp.Forms.Item(Me.FormUniqueID)
            Me.Form.Freeze(True)

            SetForm()

            Me.Form.Freeze(False)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetHandlers()
    End Sub

    Private Sub SetControls()

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = Me.FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveHandlers()
            End Select
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        ' Only successful after-action events of this form are handled.
        If BusinessObjectInfo.FormUID = Me.FormUniqueID AndAlso Not BusinessObjectInfo.BeforeAction AndAlso BusinessObjectInfo.ActionSuccess Then
            Select Case BusinessObjectInfo.EventType

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    ObjType = BusinessObjectInfo.Type
                    ObjKey = BusinessObjectInfo.ObjectKey

            End Select
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = Me.FormUniqueID Then
            Try
                ' Before the action, the popup is built only in OK or update mode and only for a
                ' click outside any item; the after-action event always removes it, so the menu
                ' exists only while the context menu is open.
                If eventInfo.BeforeAction Then
                    If (Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE Or Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_OK_MODE) AndAlso eventInfo.BeforeAction AndAlso eventInfo.ItemUID = "" Then
                        CreaMenuContestuale()
                    End If
                Else
                    RimuoviMenuContestuale()
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
                ' Also removed on error so a partly built menu does not linger.
                RimuoviMenuContestuale()
            End Try
        End If
    End Sub
    Private Sub CreaMenuContestuale()
        ' AggiungiMenu creates the popup under menu "1280" with the add-on icon; its SubMenus
        ' collection receives the two string entries.
        Dim menu = AddOn.AggiungiMenu(AddOn.sboApp.Menus.Item("1280"), mdlCostantiUtente.UID_MY_MENU_DOCLINKMAIN, "Documenti collegati", SAPbouiCOM.BoMenuType.mt_POPUP, -1, UIContext.PathIconaRing).SubMenus
        menu.Add(mdlCostantiUtente.UID_MY_MENU_DOCLINKVISUALIZZA, "Visualizza", SAPbouiCOM.BoMenuType.mt_STRING, 1)
        menu.Add(mdlCostantiUtente.UID_MY_MENU_DOCLINKCOLLEGANUOVO, "Collega nuovo documento", SAPbouiCOM.BoMenuType.mt_STRING, 1)
    End Sub


    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_DOCLINKMAIN)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Runs after SAP has handled the click, and only for the active form.
            If Me.Form.Selected AndAlso Not pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case mdlCostantiUtente.UID_MY_MENU_DOCLINKVISUALIZZA
                        ServiziDocumentoCollegato.VisualizzaDocumentiCollegati(ObjType, GetCurrentObjectId())
                    Case mdlCostantiUtente.UID_MY_MENU_DOCLINKCOLLEGANUOVO
                        MostraRicercaDocumento()
                End Select
            End If
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub


    Private Sub MostraRicercaDocumento()
        ' The lookup is opened on the form's own object type, so the user picks another record of
        ' the same kind.
        Dim cfl As New Common.UI.ChooseFromListHelper(ObjType)
        AddHandler cfl.GetConditions, AddressOf GetConditionsHandler
        AddHandler cfl.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler
        AddHandler cfl.CflFormClosed, AddressOf CflFormClosesHandler
        cfl.Show()
    End Sub

    Private Sub GetConditionsHandler(ByVal cfl As SAPbouiCOM.ChooseFromList)
        ' Only records whose U_BRABENEX_COLLEGABIL is "Y" are offered in the lookup.
        Dim cons As SAPbouiCOM.Conditions = cfl.GetConditions()
        Dim myCon As SAPbouiCOM.Condition = cons.Add()
        myCon.Alias = "U_BRABENEX_COLLEGABIL"
        myCon.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        myCon.CondVal = "Y"
        cfl.SetConditions(cons)

    End Sub

    Private Sub SelezioneEffettuataHandler(ByVal cflEvent As SAPbouiCOM.ChooseFromListEvent)

        Dim link As New BO.DocumentoCollegato
        link.ObjectType = ObjType

        ' The link pairs the current record (IdOggetto1) with the first selected row (IdOggetto2).
        ' Journal entries are keyed by TransId and other objects by DocEntry.
        link.IdOggetto1 = GetCurrentObjectId()
        If ObjType = CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString Then
            link.IdOggetto2 = CInt(cflEvent.SelectedObjects.GetValue("TransId", 0))
        Else
            link.IdOggetto2 = CInt(cflEvent.SelectedObjects.GetValue("DocEntry", 0))
        End If

        Try
            ServiziDocumentoCollegato.CreaCollegamento(link)

            Common.AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        Catch exValidate As ValidationException

            ' A ValidationException message goes to the status bar as it is; other errors show a
            ' generic message with the details.
            Common.AddOn.StatusBarMsg(exValidate.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)

        Catch ex As Exception
            Common.AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try

    End Sub

    Private Sub CflFormClosesHandler(ByVal istanza As Common.UI.ChooseFromListHelper)
        ' Detaching all three handlers means the helper no longer holds references to this
        ' object's methods once its list is closed.
        RemoveHandler istanza.GetConditions, AddressOf GetConditionsHandler
        RemoveHandler istanza.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler
        RemoveHandler istanza.CflFormClosed, AddressOf CflFormClosesHandler
    End Sub

    ''' <summary>
    ''' Depends on ObjType and ObjKey from the last data load. It parses the key XML with the
    ''' journal-entry reader or the document-entry reader to give the numeric id.
    ''' </summary>
    Private Function GetCurrentObjectId() As Integer
        If ObjType = CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString Then
            Return Common.Servizi.ServiziXml.GetPrimaNotaJdtNumFromXml(ObjKey)
        Else
            Return Common.Servizi.ServiziXml.GetDocumentEntryFromXml(ObjKey)
        End If
    End Function
End Class
