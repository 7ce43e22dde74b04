' Adapts a document form opened for draft management so that it saves drafts instead of posting
' documents. The constructor adds a save-draft button beside the standard buttons, binds a data
' source to it and sets event filters. The layout and caption differ when the draft is new. The
' handlers act only on this form: pressing the button runs the withholding check and then triggers
' the save through a menu, some menus are refused, and adding a real document from an existing
' draft needs confirmation. A flag set by one menu lets the next data-add event through without
' asking.
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi

Partial Public Class CatchGestBozze

#Region "Costanti"

    Const UID_cmdSalvaBozza = "BRABENEX_SB"
    Private Const UID_cmdInterrompere As String = "2"
    Private Const UID_cmdOK As String = "1"

    Private Const UID_lnkRitenutaAcconto = "173"
    Private Const UID_txtImportoRitenuta = "166"

#End Region

#Region "Private"

    Dim ItemCmdSalvaBozza As Item
    Private cmdSalvaBozza As Button
    Private ItemInterrompere As Item
    Private ItemOK As Item
    Dim txtImportoRitenuta As EditText

    Private Form As SAPbouiCOM.Form
    Private _FormUniqueID As String
    Private _NuovaBozza As Boolean

    ''' <summary>
    ''' True by default; menu 6005 clears it and the next FORM_DATA_ADD before-action event restores
    ''' it, so only that one add skips the confirmation.
    ''' </summary>
    Private ProcessaFormDataAdd As Boolean = True

#End Region

    Public Sub New(ByVal formUID As String, ByVal nuovaBozza As Boolean)
        Try
            _FormUniqueID = formUID
            _NuovaBozza = nuovaBozza
            Form = sboApp.Forms.Item(_FormUniqueID)
            Form.Freeze(True)
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ' Unfreezes on failure too, so an error during setup does not leave the form frozen.
            If Form IsNot Nothing Then Form.Freeze(False)
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." + ex.ToString)
        End Try
    End Sub

#Region "Form"

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        If _NuovaBozza Then Form.Title &= " - Nuova bozza documento"
    End Sub

    Private Sub SetControls()
        ItemInterrompere = Form.Items.Item(UID_cmdInterrompere)
        ItemOK = Form.Items.Item(UID_cmdOK)
        ' OK's left position is read before OK is hidden, so for a new draft the button takes
        ' exactly its place.
        Dim L = ItemOK.Left
        ItemCmdSalvaBozza = Form.Items.Add(UID_cmdSalvaBozza, SAPbouiCOM.BoFormItemTypes.it_BUTTON)
        ItemCmdSalvaBozza.Top = ItemInterrompere.Top
        ItemCmdSalvaBozza.Width = ItemOK.Width
        cmdSalvaBozza = Form.Items.Item(UID_cmdSalvaBozza).Specific

        If _NuovaBozza Then
            ItemOK.Visible = False
            ItemCmdSalvaBozza.Left = L
            cmdSalvaBozza.Caption = "Crea bozza"
        Else
            ' For an existing draft the button takes Cancel's place and Cancel moves right by the
            ' button width plus 5. Example: with a button 65 wide, Cancel at Left 80 moves to 80 +
            ' 65 + 5 = 150.
            ItemCmdSalvaBozza.Left = ItemInterrompere.Left
            ItemInterrompere.Left = ItemCmdSalvaBozza.Left + ItemCmdSalvaBozza.Width + 5
            cmdSalvaBozza.Caption = "Salva bozza"
        End If

        txtImportoRitenuta = Form.Items.Item(UID_txtImportoRitenuta).Specific
        ' The new button becomes the form's default button in place of OK.
        Form.DefButton = UID_cmdSalvaBozza

    End Sub


    Private Sub SetUDSAndBind()

        ' The button UID is also used as the data source name, with type short text and length 1.
        AddUDSAndBind(Form, UID_cmdSalvaBozza, UID_cmdSalvaBozza, BoDataType.dt_SHORT_TEXT, 1)

    End Sub

#End Region

#Region "Eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID = _FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType

                    Case BoEventTypes.et_ITEM_PRESSED
                        If pVal.ItemUID = UID_cmdSalvaBozza Then
                            SalvaBozza()
                        End If

                    Case BoEventTypes.et_FORM_UNLOAD
                        ' The filters set in SetForm are removed only after the form has unloaded.
                        RemoveFilters()

                End Select
            End If

        End If

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As MenuEvent, ByRef BubbleEvent As Boolean)
        ' Acts only while this form is selected and before the menu runs.
        If Form.Selected AndAlso pVal.BeforeAction Then
            Select Case pVal.MenuUID
                ' These menu IDs are cancelled with a warning while this form is selected.
                Case "1281", "1290", "1289", "1288", "1291", "1282"
                    BubbleEvent = False
                    StatusBarMsg("Non consentito in gestione bozze.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                Case "6005"
                    'Nuovo documento o duplica documento
                    ProcessaFormDataAdd = False
            End Select
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = _FormUniqueID Then
            If BusinessObjectInfo.BeforeAction Then
                Select Case BusinessObjectInfo.EventType
                    Case BoEventTypes.et_FORM_DATA_ADD

                        ' When menu 6005 has cleared the flag, this add goes through unchecked and
                        ' the flag is reset, so only that one add skips ConfermaCreazione.
                        If ProcessaFormDataAdd Then
                            If Not ConfermaCreazione() Then
                                BubbleEvent = False
                                Exit Sub
                            End If
                        Else
                            ProcessaFormDataAdd = True
                            Exit Sub
                        End If
                End Select
            Else
                If BusinessObjectInfo.ActionSuccess Then
                    Select Case BusinessObjectInfo.EventType
                        Case BoEventTypes.et_FORM_DATA_UPDATE
                            ' After a successful update, both buttons that could save again are
                            ' disabled and success is shown.
                            ItemCmdSalvaBozza.Enabled = False
                            ItemOK.Enabled = False
                            StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub SalvaBozza()
        ' Static flag kept across presses: it is set after the user chooses to open the
        ' withholding table, so the next call saves at once and clears it without asking again.
        Static SalvataDomandaRitenuta As Boolean
        If SalvataDomandaRitenuta Then
            'Ho già salvato la risposta alla domanda sul fatto di mostrare la ritenuta o meno, 
            'schedulo il salvataggio fisico e proseguo qua senza rifar partire tutto il processo
            SalvaComeBozza()
            SalvataDomandaRitenuta = False
            Exit Sub
        End If
        If DocumentoHaRitenutaAcconto() Then
            ' Yes opens the withholding table and defers saving, No saves straight away, and
            ' Interrompere stops without saving.
            Select Case DomandaRitenutaAcconto()
                Case BoMessageBoxButtons.mb_Button1
                    'Il Click inizia nel bBubbleEvent e termina nel post, e poi chiama il datasaveevent, la prima parte del bubble event
                    'visualizza la domanda, nella seconda parte eseguita posteriormente mostra la ritenuta e salva nuovamente la bozza.
                    Form.Items.Item(UID_lnkRitenutaAcconto).Click(SAPbouiCOM.BoCellClickType.ct_Regular)
                    SalvataDomandaRitenuta = True
                    Exit Sub
                Case BoMessageBoxButtons.mb_Button2
                    'Premuto No, prosegue con il salvataggio.
                Case BoMessageBoxButtons.mb_Button3
                    'Premuto Interrompere
                    Exit Sub
            End Select
        End If
        SalvaComeBozza()
    End Sub

    Private Sub SalvaComeBozza()
        ' Saving goes through menu 5907, and only when that menu is enabled; otherwise an error
        ' message is shown and nothing is saved.
        If sboApp.Menus.Item("5907").Enabled Then
            sboApp.ActivateMenuItem("5907")
        Else
            StatusBarMsg("Funzione non disponibile al momento, possibile mancanza di informazioni.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End If
    End Sub

    Private Function ConfermaCreazione() As Boolean
        'Se la bozza è nuova rimane tutto così
        'se si sta creando un nuovo documento avverte l'utente che il doc finale verrà veramente creato
        If _NuovaBozza Then Return True
        ' Default button 2 is No; only answer 1 (Si) lets the add go on, and any other answer
        ' cancels it through BubbleEvent.
        If sboApp.MessageBox("ATTENZIONE: si sta per creare un nuovo documento effettivo e non un bozza!" & vbNewLine & "Si desidera continuare?", 2, "Si", "No") = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function DomandaRitenutaAcconto() As Integer
        Return sboApp.MessageBox("Il documento è soggetto a ritenuta d'acconto. Aprire la tabella per l'elaborazione?", 1, "Si", "No", "Interrompere")
    End Function

    Private Function DocumentoHaRitenutaAcconto() As Boolean
        ' Any non-blank text in the withholding amount field counts, whatever value it shows.
        If txtImportoRitenuta.String.Trim = "" Then Return False
        Return True
    End Function

#End Region

#Region "Overridden"

#End Region

End Class
