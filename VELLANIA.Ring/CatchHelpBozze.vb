' Adds a label, a linked button and a read-only count field next to the card-code field of an SAP
' Business One form, to show how many purchase-invoice drafts the entered code has. The
' constructor creates these items, binds the count field to a user data source and hides them.
' Validating the card code or name asks DraftsDM for the count and shows the items when it is
' above zero. Pressing the link either opens the only draft or lists several drafts in
' frmElencoBozze. The items are hidden again after a successful add, and by other events outside
' add mode.
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common

Partial Public NotInheritable Class CatchHelpBozze

#Region "Variabili locali"

    ''' <summary>
    ''' UIDs of the host form's card code and name items, given by the caller. Validating either one
    ''' triggers the count.
    ''' </summary>
    Private UID_txtCardCode As String
    Private UID_txtCardName As String
    ''' <summary>
    ''' UIDs of the items this class adds to the host form. They must not already exist there, or
    ''' Items.Add fails.
    ''' </summary>
    Private Const UID_lblBozze As String = "lblBozze"
    Private Const UID_lnkBozze As String = "lnkBozze"
    Private Const UID_txtBozze As String = "txtBozze"
    Private txtCardCodeItem As SAPbouiCOM.Item
    Private txtCardCode As SAPbouiCOM.EditText
    Private lblBozzeItem As SAPbouiCOM.Item
    Private lblBozze As SAPbouiCOM.StaticText
    Private lnkBozze As SAPbouiCOM.LinkedButton
    Private lnkBozzeItem As SAPbouiCOM.Item
    Private txtBozze As SAPbouiCOM.EditText
    Private txtBozzeItem As SAPbouiCOM.Item

    Private Form As SAPbouiCOM.Form

#End Region

#Region "Funzioni private"

    Private FormUniqueID As String
    Private _ObjectType As String

#End Region

#Region "Costruttori"

    Public Sub New(formUID As String, objectType As SAPbobsCOM.BoObjectTypes, cardCodeItemUID As String, cardNameItemUID As String)
        Try
            _ObjectType = CInt(objectType).ToString
            FormUniqueID = formUID
            UID_txtCardCode = cardCodeItemUID
            UID_txtCardName = cardNameItemUID
            Form = AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ' Unfreezes the form on failure so it is not left frozen.
            If Form IsNot Nothing Then Form.Freeze(False)
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Funzioni Public"

#End Region

#Region "Funzioni Private"

#Region "Impostazione form"

    ''' <summary>
    ''' Items are created by SetControls before SetUDSAndBind binds one of them, and they start
    ''' hidden.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        ShowBozzeItems(False)
    End Sub

    Private Sub SetControls()
        ' txtCardCodeItem must be set before CreaItemsBozze, which places the new items relative
        ' to it.
        txtCardCodeItem = Form.Items.Item(UID_txtCardCode)
        txtCardCode = Form.Items.Item(UID_txtCardCode).Specific
        CreaItemsBozze()
        lblBozze = Form.Items.Item(UID_lblBozze).Specific
        lnkBozze = Form.Items.Item(UID_lnkBozze).Specific
        lblBozze.Caption = "Bozze di tipo modello"
        txtBozze = Form.Items.Item(UID_txtBozze).Specific
    End Sub

    Private Sub SetUDSAndBind()
        ' The count is held in user data source "UDS_1" as a short number, and SetUdsValue writes
        ' to it in the item event.
        AddUDSAndBind(Form, UID_txtBozze, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
    End Sub

    Private Sub CreaItemsBozze()
        'LABEL BOZZE
        lblBozzeItem = Form.Items.Add(UID_lblBozze, SAPbouiCOM.BoFormItemTypes.it_STATIC)
        With lblBozzeItem
            ' Layout example: a card code at Left 100 with Width 150 gives the label Left 260. The
            ' link then sits at 365, over the label's last 15 pixels, and the text field starts at
            ' 380.
            .Left = txtCardCodeItem.Left + txtCardCodeItem.Width + 10
            .Top = txtCardCodeItem.Top
            .Width = 120
        End With
        'LINK BOZZE
        lnkBozzeItem = Form.Items.Add(UID_lnkBozze, SAPbouiCOM.BoFormItemTypes.it_LINKED_BUTTON)
        With lnkBozzeItem
            .Left = lblBozzeItem.Left + lblBozzeItem.Width - 15
            .Top = lblBozzeItem.Top + 1
        End With
        'TEXT BOZZE
        txtBozzeItem = Form.Items.Add(UID_txtBozze, SAPbouiCOM.BoFormItemTypes.it_EDIT)
        With txtBozzeItem
            .Left = lblBozzeItem.Left + lblBozzeItem.Width
            .Top = lblBozzeItem.Top
            .Enabled = False
        End With
        ' The links are set only after all three items exist, because each refers to another item
        ' by UID.
        lnkBozzeItem.LinkTo = UID_txtBozze
        txtBozzeItem.LinkTo = UID_txtCardCode
        lblBozzeItem.LinkTo = UID_txtBozze
    End Sub

    Private Sub ShowBozzeItems(show As Boolean)
        If show Then
            ' Showing the items also makes sure the count field stays read-only.
            If txtBozzeItem.Enabled Then txtBozzeItem.Enabled = False
        End If
        lblBozzeItem.Visible = show
        lnkBozzeItem.Visible = show
        txtBozzeItem.Visible = show
    End Sub

#End Region

#Region "Event Handlers e filtri"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Static, so it keeps the last validated card code between events. A repeat validation
        ' with the same code skips the query while the count is shown.
        Static oldValue As String = ""
        If pVal.FormUID <> FormUniqueID OrElse pVal.BeforeAction Then Exit Sub
        ' Outside add mode, any after-action event except unload hides the items first. So there
        ' they reappear only when a validate in this same call finds drafts.
        If pVal.EventType <> SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD AndAlso Form.Mode <> SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
            ShowBozzeItems(False)
        End If
        Select Case pVal.EventType
            Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                If pVal.ItemUID = UID_txtCardCode OrElse pVal.ItemUID = UID_txtCardName Then
                    Dim numBozze As Integer
                    ' The query is skipped only when the code is unchanged and the count is still
                    ' visible. oldValue is updated after every validate of the two items.
                    If oldValue <> txtCardCode.Value OrElse Not txtBozzeItem.Visible Then
                        numBozze = DraftsDM.GetNumFattureAcquisto(txtCardCode.Value, BO.EnumTipoBozza.FatturaAcquisto)
                        If numBozze > 0 Then
                            SetUdsValue(Form, UID_txtBozze, numBozze.ToString)
                            ShowBozzeItems(True)
                        Else
                            ShowBozzeItems(False)
                        End If
                    End If
                    oldValue = txtCardCode.Value
                End If
            Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                If pVal.ItemUID = UID_lnkBozze Then
                    ' The drafts are read again when the link is pressed. With none, nothing
                    ' opens.
                    Dim lst As IList(Of SAPbobsCOM.Documents) = DraftsDM.GetFattureAcquisto(txtCardCode.Value, BO.EnumTipoBozza.FatturaAcquisto)
                    Select Case lst.Count
                        Case 1 'Apri direttamente la bozza per modificarla
                            OpenBusinessObjectInApplication(lst(0).DocEntry.ToString, SAPbouiCOM.BoLinkedObject.lf_Drafts)
                        Case Is > 1 'Visualizza elenco bozze
                            Dim frmElenco As New frmElencoBozze(lst)
                            frmElenco.Show()
                    End Select
                End If
            Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                RemoveFilters()
        End Select
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        ' After a successful add, the count no longer applies to the new document, so the items
        ' are hidden.
        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso Not BusinessObjectInfo.BeforeAction AndAlso BusinessObjectInfo.ActionSuccess Then
            Select Case BusinessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                    ShowBozzeItems(False)
            End Select
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    End Sub

#End Region

#End Region

End Class
