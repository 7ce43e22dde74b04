' Runs a SAP Business One form where, for each non-superuser, an administrator turns
' account-grouping restrictions on or off and picks the allowed groupings. The constructor creates
' the form, binds controls and handlers, then fills the user and grouping grids. Clicking a user's
' row header loads that user's settings into a WorkUser cache on first view and shows them. Before
' another user is shown, the grid state is written back into the previous user's cached object. OK
' saves every changed entry, and context menus copy and paste settings between users and select
' groupings in bulk.
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.UI
Imports VELLANIA.Common.Servizi
Imports PRINOFEN.Common.AppFX.Utils

Partial Public Class frmParamAutorizRaggrContiUtente

    ''' <summary>
    ''' Used to create the form, to register and remove the event filters, and in load error
    ''' messages.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_PARAM_AUTORIZ_RAGG_CONTI_UTENTE

    Private Const UID_grdUtenti As String = "grdUtenti"
    Private Const UID_grdRaggruppamenti As String = "grdRaggrup"

    Private Const UID_ColgrdUtenti_Id As String = "Id"
    Private Const UID_ColgrdUtenti_Nome As String = "Nome"
    Private Const UID_ColgrdRaggr_GroupCode As String = "GroupCode"
    Private Const UID_ColgrdRaggr_GroupName As String = "GroupName"
    Private Const UID_ColgrdRaggr_Sel As String = "Sel"

    Private Const UID_ColRowsHeader As String = "RowsHeader"

    ''' <summary>
    ''' Frame item that ResizeForm stretches beside the user grid.
    ''' </summary>
    Private Const UID_Rectangle As String = "5"

    Private Const UID_chkAbilitaRestrizioni As String = "chkAbilRes"

    Private Const UID_txtFocus As String = "txtFocus"
    Private Const UID_cmdOK As String = "cmdOk"
    Private Const UID_cmdInterrompere As String = "2"

    Private grdUtenti As SAPbouiCOM.Grid
    Private grdRagg As SAPbouiCOM.Grid
    Private chkAbilitaRestrizioni As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Cache entry for one user: Caricato means Utente holds data read from the database,
    ''' Modificato means it changed since its last save, and Salvato means the last OK wrote it.
    ''' Utente stays Nothing until the user is first shown or pasted into.
    ''' </summary>
    Private Class WorkUser
        Public Id As Integer
        Public Utente As BO.Utente
        Public Caricato As Boolean
        Public Modificato As Boolean
        Public Salvato As Boolean

        Public Sub New(newId As Integer)
            Me.Id = newId
            Me.Utente = Nothing
            Me.Caricato = False
            Me.Modificato = False
            Me.Salvato = False
        End Sub
    End Class
    ''' <summary>
    ''' One entry per non-superuser, built in SetData; paste swaps an entry, so lookups go by Id,
    ''' never by list position.
    ''' </summary>
    Private _WorkUsers As List(Of WorkUser)
    ''' <summary>
    ''' Entry whose settings are on screen; Nothing until a user row header is first pressed, and
    ''' the target of ItemChanged, copy, paste and the save flush.
    ''' </summary>
    Private _SelectedUser As WorkUser = Nothing
    ''' <summary>
    ''' Clone taken by the copy menu; the paste entry is offered only while this is not Nothing.
    ''' </summary>
    Private _UtenteCopiato As BO.Utente = Nothing
    ''' <summary>
    ''' True from the first edit until a save completes; it drives the OK caption and the close
    ''' confirmation.
    ''' </summary>
    Private _DatiModificati As Boolean = False

    Public Sub New()
        ' Setup runs inside a freeze so control changes are not repainted one by one.
        Try
            Me.CreateForm()

            Me.Form.Freeze(True)

            Me.FormUniqueID = Me.Form.UniqueID
            Me.SetForm()

            Me.SetData()

            Me.Form.Freeze(False)

        Catch ex As Exception
            ServiziLog.LogException(ex)

            ' COM exceptions with error code -10 are only logged; any other failure is also shown
            ' to the user.
            If Not (TypeOf ex Is Runtime.InteropServices.COMException) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FORM_TYPE, ex.ToString))
            Else
                If Not (CType(ex, Runtime.InteropServices.COMException).ErrorCode = -10) Then
                    sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FORM_TYPE, ex.ToString))
                End If
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim fcp As SAPbouiCOM.FormCreationParams
        fcp = CType(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)

        fcp.FormType = Me.FORM_TYPE
        ' The layout comes from an embedded XML resource, adapted for font size before the form is
        ' added.
        fcp.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ParamAutorizRaggrContiUtente)
        ' This ID is copied to FormUniqueID, which every handler compares so events from other
        ' forms are ignored.
        fcp.UniqueID = GenerateFormUID()

        Me.Form = sboApp.Forms.AddEx(fcp)
    End Sub

    Public Sub Show()
        If Me.Form IsNot Nothing Then
            UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If
    End Sub

    Private Sub SetForm()
        ' Grid and checkbox fields must be resolved first, since the later steps and every handler
        ' use them.
        Me.SetControls()

        Me.SetUDSAndBind()

        Me.SetEventFilters()

        Me.AddHandlers()

        Form.SupportedModes = 0

        Form.Settings.Enabled = False

        ' The grouping grid and the checkbox stay disabled until MostraDatiUtente shows a user.
        Me.EnableControls(False)

        Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Enabled = False
    End Sub

    Private Sub SetControls()
        Me.grdUtenti = DirectCast(Me.Form.Items.Item(UID_grdUtenti).Specific, SAPbouiCOM.Grid)
        Me.grdRagg = DirectCast(Me.Form.Items.Item(UID_grdRaggruppamenti).Specific, SAPbouiCOM.Grid)
        Me.chkAbilitaRestrizioni = DirectCast(Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Specific, SAPbouiCOM.CheckBox)
    End Sub

    Private Sub SetUDSAndBind()
        ' The checkbox is bound to a one-character user data source, which MostraDatiUtente sets
        ' to Y or N.
        AddUDSAndBind(Me.Form, UID_chkAbilitaRestrizioni, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, Me.FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetData()
        Dim dt As SAPbouiCOM.DataTable
        Dim usrs As System.Collections.Generic.IList(Of SAPbobsCOM.Users)
        Try
            ' Superusers are excluded, so the grid and _WorkUsers hold only the users this form
            ' manages.
            usrs = DAL.UsersDM.GetAllNonSuperusers()

            _WorkUsers = New System.Collections.Generic.List(Of WorkUser)

            dt = Me.grdUtenti.DataTable
            dt.Rows.Clear()
            ' All rows are added in one call and then filled by index, so grid row i matches
            ' usrs(i) and the i-th WorkUser.
            dt.Rows.Add(usrs.Count)
            For i As Integer = 0 To usrs.Count - 1
                dt.SetValue(UID_ColgrdUtenti_Id, i, usrs.Item(i).InternalKey)
                dt.SetValue(UID_ColgrdUtenti_Nome, i, usrs.Item(i).UserName)

                _WorkUsers.Add(New WorkUser(usrs.Item(i).InternalKey))
            Next
            dt = Nothing

            ComUtils.Release(usrs)

            ' Only code and name are filled; the Sel column is set later per user by ClearUserData
            ' and MostraDatiUtente.
            Dim raggruppamenti As IList(Of BO.RaggruppamentoPianoConti) = DAL.RaggruppamentoPianoContiDM.GetAll()

            dt = Me.grdRagg.DataTable
            dt.Rows.Clear()
            dt.Rows.Add(raggruppamenti.Count)
            For i As Integer = 0 To raggruppamenti.Count - 1
                dt.SetValue(UID_ColgrdRaggr_GroupCode, i, raggruppamenti.Item(i).Codice)
                dt.SetValue(UID_ColgrdRaggr_GroupName, i, raggruppamenti.Item(i).Descrizione)
            Next
            dt = Nothing

        Catch ex As Exception
            ' Errors are logged and shown, and the form still opens with whatever was loaded.
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    Private Sub ResizeForm()
        Me.Form.Freeze(True)

        With Me.Form.Items
            ' The user grid has a fixed width, and the frame takes the rest: for a 600x400 client
            ' area, grid height is 342, frame height 320, frame width 600-216-18 = 366.
            .Item(UID_grdUtenti).Width = 216
            .Item(UID_grdUtenti).Height = Me.Form.ClientHeight - 58
            .Item(UID_Rectangle).Height = Me.Form.ClientHeight - 80
            .Item(UID_Rectangle).Width = Me.Form.ClientWidth - .Item(UID_grdUtenti).Width - 18
        End With

        ResizeColumns()

        Me.Form.Freeze(False)
    End Sub

    Private Sub ResizeColumns()
        Me.grdUtenti.AutoResizeColumns()
        Me.grdRagg.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Adds and removes context-menu entries under menu 1280 just before the menu opens, so each
    ''' entry appears only over the grid it applies to.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = Me.FormUniqueID Then
            Try
                Dim ms As SAPbouiCOM.Menus

                ' Copy is offered only on a real user row, and paste only once something was
                ' copied.
                If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdUtenti AndAlso eventInfo.Row <> -1 Then
                    ms = sboApp.Menus.Item("1280").SubMenus
                    ms.Add(UID_MY_MENU_COPYSETTINGS, "Copia autorizzazioni", SAPbouiCOM.BoMenuType.mt_STRING, 1)
                    If Not Me._UtenteCopiato Is Nothing Then ms.Add(UID_MY_MENU_PASTESETTINGS, "Incolla autorizzazioni", SAPbouiCOM.BoMenuType.mt_STRING, 2)

                    ' Clicking the right-clicked row's header makes that row the selected user
                    ' before copy or paste act on _SelectedUser.
                    Me.grdUtenti.Columns.Item(UID_ColRowsHeader).Click(eventInfo.Row, False)
                Else
                    ' Every other right-click, including the after-action pass, removes the
                    ' entries so they do not linger on other items.
                    If sboApp.Menus.Exists(UID_MY_MENU_COPYSETTINGS) Then sboApp.Menus.RemoveEx(UID_MY_MENU_COPYSETTINGS)
                    If sboApp.Menus.Exists(UID_MY_MENU_PASTESETTINGS) Then sboApp.Menus.RemoveEx(UID_MY_MENU_PASTESETTINGS)
                End If

                If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdRaggruppamenti Then
                    ms = sboApp.Menus.Item("1280").SubMenus
                    ms.Add(UID_MY_MENU_SELECTALL, "Seleziona tutto", SAPbouiCOM.BoMenuType.mt_STRING, 1)
                    ms.Add(UID_MY_MENU_DESELECTALL, "Deseleziona tutto", SAPbouiCOM.BoMenuType.mt_STRING, 2)
                    ms.Add(UID_MY_MENU_INVERTSELECTION, "Inverti selezione", SAPbouiCOM.BoMenuType.mt_STRING, 3)
                Else
                    If sboApp.Menus.Exists(UID_MY_MENU_SELECTALL) Then sboApp.Menus.RemoveEx(UID_MY_MENU_SELECTALL)
                    If sboApp.Menus.Exists(UID_MY_MENU_DESELECTALL) Then sboApp.Menus.RemoveEx(UID_MY_MENU_DESELECTALL)
                    If sboApp.Menus.Exists(UID_MY_MENU_INVERTSELECTION) Then sboApp.Menus.RemoveEx(UID_MY_MENU_INVERTSELECTION)
                End If

            Catch ex As Exception
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Static s_SelectedRow As Integer = -1
        Dim WU As WorkUser

        ' Menu events are application-wide, so they are handled only while this form is the active
        ' one.
        If Me.Form.Selected Then
            Try
                If pVal.BeforeAction Then
                    If Me.grdUtenti.Rows.SelectedRows.Count > 0 Then
                        s_SelectedRow = Me.grdUtenti.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
                    Else
                        s_SelectedRow = -1
                    End If
                Else
                    Select Case pVal.MenuUID
                        Case UID_MY_MENU_COPYSETTINGS
                            ' The clone keeps later edits to this user from changing the copied
                            ' settings.
                            Me._UtenteCopiato = Me._SelectedUser.Utente.ClonaUtente()

                        Case UID_MY_MENU_PASTESETTINGS
                            ' A fresh entry gets its own clone with the target's Id, and is marked
                            ' loaded and modified so that MostraDatiUtente shows it without
                            ' rereading the database and OK saves it.
                            WU = New WorkUser(Me._SelectedUser.Id)
                            WU.Utente = Me._UtenteCopiato.ClonaUtente()
                            WU.Utente.Id = Me._SelectedUser.Id
                            WU.Caricato = True
                            WU.Modificato = True
                            WU.Salvato = False

                            ' The old entry is replaced by the new object; MostraDatiUtente then
                            ' makes WU the selected user.
                            Dim U As WorkUser = (From U1 In Me._WorkUsers Where U1.Id = Me._SelectedUser.Id).First()
                            Me._WorkUsers.Remove(U)
                            Me._WorkUsers.Add(WU)

                            Me.MostraDatiUtente(WU.Id)
                            ' Called after MostraDatiUtente so the modified flag lands on the new
                            ' entry.
                            Me.ItemChanged()

                        Case UID_MY_MENU_SELECTALL
                            Me.SelAllRaggruppamenti(True)
                            Me.ItemChanged()

                        Case UID_MY_MENU_DESELECTALL
                            Me.SelAllRaggruppamenti(False)
                            Me.ItemChanged()

                        Case UID_MY_MENU_INVERTSELECTION
                            Me.InvertSelRaggruppamenti()
                            Me.ItemChanged()

                    End Select
                End If

            Catch ex As Exception
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub SelAllRaggruppamenti(sel As Boolean)
        Dim val As String

        Me.Form.Freeze(True)

        With Me.grdRagg.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                ' Sets every row to Y or N inside one freeze.
                val = IIf(sel, "Y", "N").ToString
                .SetValue(UID_ColgrdRaggr_Sel, i, val)
            Next
        End With

        Me.Form.Freeze(False)
    End Sub

    Private Sub InvertSelRaggruppamenti()
        Dim val As String

        Me.Form.Freeze(True)

        With Me.grdRagg.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                val = .GetValue(UID_ColgrdRaggr_Sel, i).ToString
                ' Any value other than Y becomes Y, including rows cleared by ClearUserData.
                .SetValue(UID_ColgrdRaggr_Sel, i, IIf(val = "Y", "N", "Y").ToString)
            Next
        End With

        Me.Form.Freeze(False)
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If (pVal.FormUID = Me.FormUniqueID) Then
            Try
                If pVal.BeforeAction Then
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_CLICK
                            Select Case pVal.ItemUID
                                Case UID_grdUtenti, UID_grdRaggruppamenti
                                    ' Clicks on the title row (-1) of either grid are cancelled.
                                    If pVal.Row = -1 Then BubbleEvent = False

                                Case Else

                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                            ' With unsaved changes, answering No (button 2) cancels the close.
                            If Me._DatiModificati AndAlso sboApp.MessageBox("Uscire senza salvare?", 2, "Si", "No") = 2 Then
                                BubbleEvent = False
                            End If

                        Case Else

                    End Select
                Else
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                            Select Case pVal.ItemUID
                                Case UID_grdUtenti
                                    ' The previous user's screen state is written back only if it
                                    ' was marked modified; unchanged entries keep their cached
                                    ' object.
                                    If pVal.ColUID = UID_ColRowsHeader AndAlso pVal.Row > -1 Then
                                        Dim idUtente As Integer = CInt(Me.grdUtenti.DataTable.GetValue(UID_ColgrdUtenti_Id, pVal.Row))

                                        If Not Me._SelectedUser Is Nothing Then
                                            If Me._SelectedUser.Modificato Then
                                                Me.AggiornaDatiUtente(Me._SelectedUser.Utente)
                                            End If
                                        End If

                                        Me.MostraDatiUtente(idUtente)
                                    End If

                                Case UID_grdRaggruppamenti
                                    ' A click in the Sel column counts as an edit only while the
                                    ' grid is enabled; a click on its title (row -1) toggles every
                                    ' row.
                                    If pVal.ColUID = UID_ColgrdRaggr_Sel AndAlso Me.Form.Items.Item(UID_grdRaggruppamenti).Enabled Then
                                        Me.ItemChanged()

                                        If pVal.Row = -1 Then
                                            Me.Manage_ColSel_Click()
                                        End If
                                    End If

                                Case UID_chkAbilitaRestrizioni
                                    ' The checkbox enables or disables the grouping grid to match
                                    ' its new state.
                                    Me.EnableControls(Me.chkAbilitaRestrizioni.Checked)

                                    Me.ItemChanged()

                                Case UID_cmdOK
                                    Me.Manage_cmdOK_Click()
                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_KEY_DOWN
                            Select Case pVal.ItemUID
                                Case UID_grdRaggruppamenti
                                    ' Space (32) toggles a Sel cell from the keyboard, so it is
                                    ' also treated as an edit.
                                    If pVal.ColUID = UID_ColgrdRaggr_Sel AndAlso pVal.CharPressed = 32 Then
                                        Me.ItemChanged()
                                    End If
                            End Select


                        Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                            Me.ResizeForm()

                        ' Removing the filters and handlers on unload stops this closed instance
                        ' from receiving events.
                        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                            Me.RemoveFilters()
                            Me.RemoveHandlers()
                    End Select
                End If

            Catch ex As Exception
                ' The failure may occur inside a frozen section, so the form is unfrozen before
                ' the error is reported.
                Me.Form.Freeze(False)

                StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)

                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Marks the shown user as changed; only the first call of an editing session switches the OK
    ''' caption to Aggiornare.
    ''' </summary>
    Private Sub ItemChanged()
        If Not Me._SelectedUser Is Nothing Then
            Me._SelectedUser.Modificato = True
            Me._SelectedUser.Salvato = False
        End If

        If Not Me._DatiModificati Then
            Me._DatiModificati = True

            DirectCast(Me.Form.Items.Item(UID_cmdOK).Specific, SAPbouiCOM.Button).Caption = "Aggiornare"
        End If
    End Sub

    Private Sub EnableControls(enable As Boolean)
        If Not enable Then
            ' Focus moves to txtFocus before the grid is disabled, unless no item is active.
            If Not Me.Form.ActiveItem = "" Then
                Me.Form.ActiveItem = UID_txtFocus
            End If
        End If

        Me.Form.Items.Item(UID_grdRaggruppamenti).Enabled = enable
    End Sub

    ''' <summary>
    ''' Clears the Sel column, then shows the user with this Id: reads from the database on first
    ''' view, sets the checkbox, marks allowed groupings Y and enables the controls. With -1, or an
    ''' Id not in _WorkUsers, it only clears, and _SelectedUser stays unchanged.
    ''' </summary>
    Private Sub MostraDatiUtente(IdUtente As Integer)
        ClearUserData()

        If IdUtente <> -1 Then
            Me.Form.Freeze(True)

            ' The query is deferred; Count and each ElementAt enumerate it again, but they always
            ' find the same entry object.
            Dim WUs = From U As WorkUser In Me._WorkUsers Where U.Id = IdUtente

            If WUs.Count > 0 Then
                'Avverto se sarà necessario aspettare per ricevere i dati
                If Not WUs.ElementAt(0).Caricato Then
                    StatusBarMsg("Caricamento dati utente in corso...", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    WUs.ElementAt(0).Utente = DAL.UtenteDM.GetByKeyRaggruppamentoConti(IdUtente)
                    StatusBarMsg("Dati utente caricati.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

                    WUs.ElementAt(0).Caricato = True
                End If

                Me._SelectedUser = WUs.ElementAt(0)

                With Me._SelectedUser.Utente
                    SetUdsValue(Me.Form, UID_chkAbilitaRestrizioni, IIf(.AbilitaRestrizioniRaggruppamentoConti, "Y", "N").ToString)

                    Dim dt As SAPbouiCOM.DataTable = Me.grdRagg.DataTable
                    For i As Integer = 0 To dt.Rows.Count - 1
                        ' Rows whose code is in the allowed list become Y and the rest keep their
                        ' cleared value; allowed codes with no grid row are ignored.
                        If .CodiciRaggruppamentoContiConsentiti.Contains(dt.GetValue(UID_ColgrdRaggr_GroupCode, i).ToString) Then
                            dt.SetValue(UID_ColgrdRaggr_Sel, i, "Y")
                        End If
                    Next
                    dt = Nothing

                    ' The grid is enabled only when restrictions are on, while the checkbox is
                    ' always enabled once a user is shown.
                    Me.EnableControls(.AbilitaRestrizioniRaggruppamentoConti)

                    Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Enabled = True
                End With
            End If

            Me.Form.Freeze(False)
        End If
    End Sub

    Private Sub ClearUserData()
        Me.Form.Freeze(True)

        With Me.grdRagg.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                .SetValue(UID_ColgrdRaggr_Sel, i, "F")
            Next
        End With

        Me.Form.Freeze(False)
    End Sub

    ''' <summary>
    ''' Copies the screen into o: the checkbox state, and the allowed list rebuilt from rows marked
    ''' Y. For rows A=Y, B=N and C=Y the list becomes [A, C]. The list is cleared first so
    ''' deselected codes are dropped, and selections are kept even when the grid is disabled.
    ''' </summary>
    Private Sub AggiornaDatiUtente(o As BO.Utente)
        With o
            .AbilitaRestrizioniRaggruppamentoConti = Me.chkAbilitaRestrizioni.Checked

            .CodiciRaggruppamentoContiConsentiti.Clear()

            Dim dt As SAPbouiCOM.DataTable = Me.grdRagg.DataTable
            For i As Integer = 0 To dt.Rows.Count - 1

                If CStr(dt.GetValue(UID_ColgrdRaggr_Sel, i)) = "Y" Then
                    .CodiciRaggruppamentoContiConsentiti.Add(CStr(dt.GetValue(UID_ColgrdRaggr_GroupCode, i)))
                End If
            Next
            dt = Nothing
        End With
    End Sub

    Private Function ControllaDati(lista As IList(Of WorkUser)) As Boolean
        Return True
    End Function

    Private Sub SelezionaUtenteInGriglia(idUtente As Integer)
        With Me.grdUtenti.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                If CInt(.GetValue(UID_ColgrdUtenti_Id, i)) = idUtente Then
                    Me.grdUtenti.Rows.SelectedRows.Clear()
                    Me.grdUtenti.Rows.SelectedRows.Add(i)

                    Me.MostraDatiUtente(idUtente)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Header toggle: if any row is Y, all rows are deselected; only when none is Y are all
    ''' selected. For example, Y/N/N becomes N/N/N, and N/N/N becomes Y/Y/Y.
    ''' </summary>
    Private Sub Manage_ColSel_Click()
        Dim anyUnselected As Boolean = True

        Me.Form.Freeze(True)

        With Me.grdRagg.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                If .GetValue(UID_ColgrdRaggr_Sel, i).ToString = "Y" Then
                    anyUnselected = False
                    Exit For
                End If
            Next
        End With

        SelAllRaggruppamenti(anyUnselected)

        Me.Form.Freeze(False)
    End Sub

    Private Sub Manage_cmdOK_Click()
        ' With nothing changed, OK simply closes the form.
        If Not Me._DatiModificati Then
            Me.Close()
            Exit Sub
        End If

        Try
            ' Edits reach the cached object only on a user switch or here, so the shown user is
            ' flushed before saving.
            If Not Me._SelectedUser Is Nothing Then
                'aggiorno i dati rilevanti per la vista corrente
                Me.AggiornaDatiUtente(Me._SelectedUser.Utente)
            End If

            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            If Me.ControllaDati(Me._WorkUsers) Then
                For Each wu As WorkUser In Me._WorkUsers

                    ' Only users changed since their last save are written. Caricato is reset,
                    ' except for the shown user, so the next view reloads the saved data from the
                    ' database.
                    If wu.Modificato And Not wu.Salvato Then

                        DAL.UtenteDM.SalvaRaggruppamentoConti(wu.Utente)

                        wu.Caricato = (wu Is Me._SelectedUser)
                        wu.Modificato = False
                        wu.Salvato = True
                    End If
                Next

                ' Entries that fail to save keep Modificato set, and _DatiModificati stays True,
                ' so a later OK retries only those.
                Me._DatiModificati = False

                ' Reloads the signed-in user's settings so the running session sees what was just
                ' saved.
                CurrentUser = DAL.UtenteDM.GetByKeyRaggruppamentoConti(Company.UserSignature)

                DirectCast(Me.Form.Items.Item(UID_cmdOK).Specific, SAPbouiCOM.Button).Caption = "OK"

                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch ex As Exception
            StatusBarMsg("Errore durante il salvataggio.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)

            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    Public Sub Close()
        ' Closing the form raises FORM_UNLOAD, where the filters and handlers are removed.
        Me.Form.Close()
    End Sub
End Class
