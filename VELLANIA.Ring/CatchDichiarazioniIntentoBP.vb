' Adds one context-menu entry to a single open form and opens frmDichiarazioniIntentoBP when that
' entry is clicked. The constructor binds to the form by unique ID. A successful load records the
' object key XML. The entry is added before the context menu opens, but only in OK or update mode,
' and it is removed after the menu closes. On click, the card code extracted from the stored key
' is passed to the new form. RemoveHandlers runs when the form unloads.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common

Partial Public Class CatchDichiarazioniIntentoBP

#Region "Variabili private"
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Private ObjType As String
    ''' <summary>
    ''' Set only by a successful load event; MostraFormDichiarazioniIntento extracts the card code
    ''' from this key XML.
    ''' </summary>
    Private ObjKey As String

#End Region

#Region "Costruttore"

    ''' <summary>
    ''' Exceptions during setup are logged and shown rather than rethrown, so the caller still gets
    ''' an instance.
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
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Inizializzazione GUI"

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetHandlers()
    End Sub

    Private Sub SetControls()

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

#End Region

#Region "Gestione Eventi"

    ''' <summary>
    ''' Pairs with SetHandlers, which is called during construction: RemoveHandlers runs once the
    ''' form has unloaded.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveHandlers()
                End Select
            End If
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            If Not BusinessObjectInfo.BeforeAction Then
                If BusinessObjectInfo.ActionSuccess Then
                    Select Case BusinessObjectInfo.EventType
                        Case BoEventTypes.et_FORM_DATA_LOAD
                            ObjType = BusinessObjectInfo.Type
                            ObjKey = BusinessObjectInfo.ObjectKey
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = FormUniqueID Then
            Try
                If eventInfo.BeforeAction Then
                    ' No entry appears in any other mode, such as add or find.
                    If Form.Mode = BoFormMode.fm_UPDATE_MODE Or Form.Mode = BoFormMode.fm_OK_MODE Then
                        If eventInfo.BeforeAction And eventInfo.ItemUID = "" Then
                            CreaMenuContestuale()
                        End If
                    End If
                Else
                    ' Removal runs after the context menu closes, so the entry is rebuilt on each
                    ' right click.
                    RimuoviMenuContestuale()
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
                ' Also removed on failure, so an entry added before the exception does not remain.
                RimuoviMenuContestuale()
            End Try
        End If
    End Sub

    Private Sub CreaMenuContestuale()
        AggiungiMenu(AddOn.sboApp.Menus.Item("1280"), UID_MY_MENU_DICHIARAZIONI_INTENTO_BP, "Dichiarazioni d'intento", BoMenuType.mt_STRING, -1, UIContext.PathIconaRing)
    End Sub

    Private Sub RimuoviMenuContestuale()
        EliminaMenu(UID_MY_MENU_DICHIARAZIONI_INTENTO_BP)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Menu events carry no form ID, so Form.Selected decides whether this instance handles
            ' the click.
            If Form.Selected Then
                If Not pVal.BeforeAction Then
                    Select Case pVal.MenuUID
                        Case UID_MY_MENU_DICHIARAZIONI_INTENTO_BP
                            ' A long warning is shown in the status bar before the form is built
                            ' and opened.
                            StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
                            MostraFormDichiarazioniIntento()
                    End Select
                End If
            End If
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    Private Sub MostraFormDichiarazioniIntento()
        Dim _frm As New frmDichiarazioniIntentoBP(Common.Servizi.ServiziXml.GetCardCodeFromXml(ObjKey))
        _frm.Show()
    End Sub

#End Region
End Class
