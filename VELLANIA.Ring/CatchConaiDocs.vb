' Adds a CONAI checkbox to an existing document form and, after a document is added with the box
' ticked, records CONAI data for that document. The constructor freezes the form while it creates
' the checkbox, binds it to a user data source and sets event filters. The checkbox is shown only
' in add mode, and menu and data-load events re-check that. A successful data event stores the
' document key, and an add event also stores the object type; GestioneConai reads both. Drafts get
' a row in a document extension table, while other types update a journal entry, which the user
' may then open.
Imports SAPbobsCOM
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Partial Public Class CatchConaiDocs
    ''' <summary>
    ''' The same UID names the checkbox item and its one-character user data source.
    ''' </summary>
    Const UID_chkConai As String = "BRABENEX_CO"
    Const UID_lblOsservazioni As String = "17"
    Const UID_ColRowsHeader As String = "0"

    Private ItemConai As SAPbouiCOM.Item
    Private chkConai As SAPbouiCOM.CheckBox
    Private ItemOsservazioni As SAPbouiCOM.Item
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private ObjectType As SAPbobsCOM.BoObjectTypes
    Private _CurrentDocId As Integer

    ''' <summary>
    ''' XPath into the event's ObjectKey XML that yields the DocEntry.
    ''' </summary>
    Private DocIdNode As String = "DocumentParams/DocEntry"

    Sub New(formUID As String)
        Try
            FormUniqueID = formUID
            Form = AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            ' The inner Finally unfreezes the form even when setup throws, and the outer Catch
            ' logs and reports the error.
            Try
                SetForm()
            Finally
                Form.Freeze(False)
            End Try
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString(), 1, "Ok", "", "")
        End Try
    End Sub

    Private Sub SetForm()
        ' The checkbox must exist before the user data source is bound to it.
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
    End Sub

    Private Sub SetControls()
        ItemOsservazioni = Form.Items.Item(UID_lblOsservazioni)
        ItemConai = Form.Items.Add(UID_chkConai, SAPbouiCOM.BoFormItemTypes.it_CHECK_BOX)
        ItemConai.Visible = False
        ItemConai.Width = ItemOsservazioni.Width
        ItemConai.Left = ItemOsservazioni.Left
        ' Puts the checkbox just above item 17 with the same left and width, e.g. a label at top
        ' 200 puts the checkbox at 184.
        ItemConai.Top = ItemOsservazioni.Top - 16
        chkConai = Form.Items.Item(UID_chkConai).Specific
        chkConai.Caption = "CONAI"
        ' Visible was just set False, so this shows and clears the box only if the form is already
        ' in add mode.
        MostraNascondiItemConai()
    End Sub

    Private Sub SetUDSAndBind()
        AddUDSAndBind(Form, UID_chkConai, UID_chkConai, SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only the after-action unload of this form removes the filters.
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction = False Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                End Select
            End If
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        ' Menu events carry no form UID, so this form's selection decides whether they apply.
        If Form.Selected Then
            If pVal.BeforeAction = False Then
                Select Case pVal.MenuUID
                    ' After any of these three menus the form may change mode, so visibility is
                    ' re-evaluated.
                    Case "1282", "1281", "1287"
                        MostraNascondiItemConai()
                End Select
            End If
        End If
    End Sub


    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            If BusinessObjectInfo.BeforeAction = False Then
                If BusinessObjectInfo.ActionSuccess Then
                    'Leggo l'id del documento
                    _CurrentDocId = Common.Servizi.ServiziXml.GetNodeValueFromXml(BusinessObjectInfo.ObjectKey, DocIdNode)

                    Select Case BusinessObjectInfo.EventType

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                            'Ricavo la tipologia di documento che serve a valutare quale campo della tabella documenti è da inserire
                            ObjectType = BusinessObjectInfo.Type
                            GestioneConai()

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                            MostraNascondiItemConai()
                        ' Updates and deletes are ignored.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub MostraNascondiItemConai()
        Dim _visible As Boolean
        ' Visible only in add mode.
        If Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
            _visible = True
        Else
            _visible = False
        End If
        ' Changes happen only on a transition. From find mode to add mode the box appears
        ' unchecked. Staying in add mode keeps the user's tick.
        If ItemConai.Visible <> _visible Then
            ItemConai.Visible = _visible
            If _visible = True Then
                chkConai.Checked = False
            End If
        End If
    End Sub

    Private Sub GestioneConai()

        ' An unticked box does nothing.
        If chkConai.Checked Then
            Try
                If ObjectType = BoObjectTypes.oDrafts Then
                    StatusBarMsg("Salvataggio CONAI su tabella utente...", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    ' CStr of the enum gives its numeric value as text, which keys the row
                    ' together with the DocEntry.
                    Dim di = New DocTestataEstensione(CStr(ObjectType), _CurrentDocId) With {.Conai = True}
                    DocTestataEstensioneDM.Crea(di)
                    StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                Else
                    StatusBarMsg("Salvataggio CONAI su prima nota in corso...", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    ' Returns the journal entry key that is offered to the user for opening.
                    Dim _CodRegistrazione As Integer = ServiziConai.AggiornaPrimaNotaDaDocumento(CStr(ObjectType), _CurrentDocId)
                    EffettuaDomanda(_CodRegistrazione)
                    StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If
            Catch ex As Exception
                StatusBarMsg("Errore durante gestione CONAI.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString(), 1, "Ok", "", "")
            Finally
                ' Cleared after success or failure so the next add starts unticked.
                chkConai.Checked = False
            End Try
        End If

    End Sub

    Private Sub EffettuaDomanda(jdtEntry As Integer)
        Dim ris = sboApp.MessageBox("Si desidera aprire la prima nota ?", 1, "Si", "No", "")
        ' MessageBox returns the 1-based index of the pressed button, so 1 means "Si".
        If ris = 1 Then
            OpenBusinessObjectInApplication(CStr(jdtEntry), SAPbouiCOM.BoLinkedObject.lf_JournalPosting)
        End If
    End Sub

End Class
