' Adds an attachment-archiving popup to the context menu of one open SAP Business One form. The
' constructor binds to the form by its unique ID and reads whether to offer archiving after an
' add. Each event handler first checks that the event belongs to that form. Successful data events
' keep _CurrentDocId current, and load events also keep ObjectType current. The menu handlers
' later pass these two values to the archiving forms and services. The popup is built before the
' context menu opens and removed after it closes, and RemoveFilters runs once the form unloads.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports System.Xml
Partial Public Class CatchArcDocs

#Region " Variabili private "
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private ObjectType As String
    Private _CurrentDocId As Integer
    Private _DomandaArcDopoAggiunta As Boolean
#End Region

#Region "Costruttori"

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
            ' This default comes from the ring parameters; the two-argument constructor overwrites
            ' it right after.
            _DomandaArcDopoAggiunta = RingParams.Archiviazione.AbilitaRichiestaArchiviazioneDopoAggiunta
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

    Public Sub New(ByVal formUID As String, ByVal DomandaArcDopoAggiunta As Boolean)
        ' Runs the full setup first, so the explicit value replaces the parameter default read
        ' there.
        Me.New(formUID)
        _DomandaArcDopoAggiunta = DomandaArcDopoAggiunta
    End Sub

#End Region

#Region "Proprieta"
    ''' <summary>
    ''' XPath to the element that holds the numeric key in the ObjectKey XML; subclasses override it
    ''' for objects whose key sits under another element.
    ''' </summary>
    Protected Overridable ReadOnly Property DocIdNode() As String
        Get
            Return "DocumentParams/DocEntry"
        End Get
    End Property
#End Region

#Region "Inizializzazione GUI"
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

#Region "Gestione Eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                End Select
            End If
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            If Not BusinessObjectInfo.BeforeAction Then
                If BusinessObjectInfo.ActionSuccess Then
                    ' Updated on every successful after-action data event of this form, whatever
                    ' its type, so it follows the record currently shown.
                    _CurrentDocId = GetDocIdFromXml(BusinessObjectInfo.ObjectKey)
                    Select Case BusinessObjectInfo.EventType
                        Case BoEventTypes.et_FORM_DATA_LOAD
                            ObjectType = BusinessObjectInfo.Type
                        ' BusinessObjectInfo.Type is used here rather than ObjectType because
                        ' ObjectType is set only by a load event, which may not have happened yet.
                        Case BoEventTypes.et_FORM_DATA_ADD
                            If _DomandaArcDopoAggiunta Then
                                ' MessageBox returns the 1-based index of the pressed button, so 1
                                ' means Si.
                                If AddOn.sboApp.MessageBox("Si desidera archiviare il documento ?", 1, "Si", "No") = 1 Then
                                    Dim frmNuovoAllegato As New frmNuovoDocAllegato(BusinessObjectInfo.Type, _CurrentDocId)
                                    frmNuovoAllegato.Show()
                                End If
                            End If
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = FormUniqueID Then
            Try
                If eventInfo.BeforeAction Then
                    ' The popup is offered only for a record shown in OK, update or view mode,
                    ' with a key, and only when the click is on the form itself rather than on an
                    ' item.
                    If Form.Mode = BoFormMode.fm_OK_MODE Or Form.Mode = BoFormMode.fm_UPDATE_MODE Or Form.Mode = BoFormMode.fm_VIEW_MODE Then
                        If _CurrentDocId <> -1 Then
                            If eventInfo.ItemUID = "" Then
                                With AggiungiMenu(AddOn.sboApp.Menus.Item("1280"), UID_MY_MENU_ARCHMAIN, "Archiviazione", BoMenuType.mt_POPUP, -1, UIContext.PathIconaRing).SubMenus
                                    .Add(UID_MY_MENU_ARCHVISDOC1, "Visualizza allegato", BoMenuType.mt_STRING, 1)
                                    .Add(UID_MY_MENU_ARCHGEALL, "Gestione allegati", BoMenuType.mt_STRING, 2)
                                    .Add(UID_MY_MENU_ARCHNUOVOALL, "Nuovo allegato", BoMenuType.mt_STRING, 3)
                                End With
                            End If
                        End If
                    End If
                Else
                    ' Removing the popup after the context menu closes means it exists only while
                    ' the menu is open and is rebuilt on each right click.
                    If AddOn.sboApp.Menus.Exists(UID_MY_MENU_ARCHMAIN) Then
                        AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_ARCHMAIN)
                    End If
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

        ' Menu events carry no form ID, so Form.Selected decides whether this instance owns the
        ' click; the type and key come from the last data event.
        If Form.Selected Then
            If Not pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case UID_MY_MENU_ARCHVISDOC1
                        ServiziArchiviazione.VisualizzaAllegati(ObjectType, _CurrentDocId)
                    Case UID_MY_MENU_ARCHGEALL
                        Dim _frm As New frmDocumentiAllegati(ObjectType, _CurrentDocId)
                        _frm.Show()
                    Case UID_MY_MENU_ARCHNUOVOALL
                        Dim _frm As New frmNuovoDocAllegato(ObjectType, _CurrentDocId)
                        _frm.Show()
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Example: "&lt;DocumentParams&gt;&lt;DocEntry&gt;42&lt;/DocEntry&gt;&lt;/DocumentParams&gt;"
    ''' selects DocEntry, whose first child is the text node "42", giving 42; an empty string or an
    ''' element with no child gives -1.
    ''' </summary>
    Private Function GetDocIdFromXml(ByVal xmlString As String) As Integer
        If xmlString = "" Then
            Return -1
        Else
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(xmlString)
            Dim _Node As XmlNode = xmlDoc.SelectSingleNode(DocIdNode).ChildNodes(0)
            If _Node Is Nothing Then
                Return -1
            Else
                Return CInt(_Node.Value)
            End If
        End If
    End Function


#End Region


End Class
