' Edits, per SAP Business One user, the business-partner restriction settings: whether
' restrictions apply, which card properties/groups are allowed, whether partners with no
' properties are included, and explicit lists of included and excluded partner codes. SetData
' fills the users and properties grids and creates one WorkUser per user. Picking a user row loads
' that user lazily into its WorkUser, and MostraDatiUtente shows it in the grids. Before another
' user is shown, AggiornaDatiUtente writes the grids back into the previous user's object. Each
' edit passes through ItemChanged, which sets the dirty flags. The OK button validates every
' modified user with ControllaDati and then saves them.
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn

Partial Public Class frmParamAutorizBpUtente


#Region " Dichiarazioni "

    ''' <summary>
    ''' Used to create the form, and also to register and later remove the event filter for this
    ''' form type.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_PARAM_AUTORIZ_BP_UTENTE

    ''' <summary>
    ''' These item and column UIDs must match the form XML resource loaded in CreateForm. Grid
    ''' column UIDs also serve as the DataTable column names that are read and written by row index.
    ''' </summary>
    Private Const UID_grdUtenti As String = "grdUtenti"
    Private Const UID_grdProprieta As String = "grdProprie"
    Private Const UID_grdBpInclusi As String = "grdBpInclu"
    Private Const UID_lblBpInclusi As String = "lblBpInclu"
    Private Const UID_grdBpEsclusi As String = "grdBpEsclu"
    Private Const UID_lblBpEsclusi As String = "lblBpEsclu"
    Private Const UID_ColgrdUtenti_Id As String = "Id"
    Private Const UID_ColgrdUtenti_Nome As String = "Nome"
    Private Const UID_ColgrdProprieta_GroupCode As String = "GroupCode"
    Private Const UID_ColgrdProprieta_GroupName As String = "GroupName"
    Private Const UID_ColgrdProprieta_Sel As String = "Sel"
    ''' <summary>
    ''' Both partner grids use the same CardCode/CardName column names. The choose-from-list handler
    ''' reads the same two names from its selected objects.
    ''' </summary>
    Private Const UID_ColgrdBpInclusi_CardCode As String = "CardCode"
    Private Const UID_ColgrdBpInclusi_CardName As String = "CardName"
    Private Const UID_ColgrdBpEsclusi_CardCode As String = "CardCode"
    Private Const UID_ColgrdBpEsclusi_CardNAme As String = "CardName"
    Private Const UID_ColRowsHeader As String = "RowsHeader"
    Private Const UID_CFL_INCLUSI As String = "cflInclusi"
    Private Const UID_CFL_ESCLUSI As String = "cflEsclusi"
    Private Const UID_Rectangle As String = "5"
    Private Const UID_chkAbilitaRestrizioni As String = "chkAbilRes"
    Private Const UID_txtFocus As String = "txtFocus"
    Private Const UID_chkIncludiBpNoProprieta As String = "chkInclAut"
    Private Const UID_cmdOK As String = "cmdOk"
    Private Const UID_cmdInterrompere As String = "2"

    Private grdUtenti As SAPbouiCOM.Grid
    Private grdProprieta As SAPbouiCOM.Grid
    Private grdBpInclusi As SAPbouiCOM.Grid
    Private grdBpEsclusi As SAPbouiCOM.Grid
    Private ColDocEntry As SAPbouiCOM.EditTextColumn
    Private chkAbilitaRestrizioni As SAPbouiCOM.CheckBox
    Private chkIncludiBpNoProprieta As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Holds one entry per row of the users grid, in the same order, all built in SetData. Each
    ''' entry's Id is the user's InternalKey.
    ''' </summary>
    Private _WorkUsers As List(Of WorkUser)
    ''' <summary>
    ''' Set only by MostraDatiUtente. It is the user whose settings are currently in the grids and
    ''' check boxes, and the one ItemChanged marks as modified.
    ''' </summary>
    Private _SelectedUser As WorkUser = Nothing
    ''' <summary>
    ''' Holds the clone made by the copy menu. The paste menu is offered only while this is not
    ''' Nothing.
    ''' </summary>
    Private _UtenteCopiato As BO.Utente = Nothing
    ''' <summary>
    ''' Form-wide dirty flag. It decides whether OK saves or just closes, and whether closing asks
    ''' for confirmation.
    ''' </summary>
    Private _DatiModificati As Boolean = False
    ''' <summary>
    ''' Recorded at right-click time so that the later menu event knows which partner grid, and
    ''' which row, the menu acts on.
    ''' </summary>
    Private _CurrentBpGridUID As String
    Private _CurrentBpRow As Integer

#End Region


    ''' <summary>
    ''' The form stays frozen while it is created, configured and filled, so it is drawn only once.
    ''' FormUniqueID is captured here because the event handlers use it to ignore other forms.
    ''' </summary>
    Public Sub New()
        Try
            Me.CreateForm()
            Me.Form.Freeze(True)
            Me.FormUniqueID = Me.Form.UniqueID
            Me.SetForm()
            Me.SetData()
            Me.Form.Freeze(False)
        Catch ex As Exception
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            ' A COM exception with error code -10 is only logged. Every other failure is also
            ' shown to the user with the form type and full exception text.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub


    Private Sub CreateForm()

        Dim cp As SAPbouiCOM.FormCreationParams
        cp = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        cp.FormType = FORM_TYPE
        ' The layout comes from an embedded XML resource, with font-size adaptation enabled before
        ' it is passed to the UI API.
        cp.XmlData = VELLANIA.Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ParamAutorizBpUtente)
        ' Each instance gets a freshly generated unique ID, which is the value the event handlers
        ' later compare against.
        cp.UniqueID = AddOn.GenerateFormUID()
        Me.Form = sboApp.Forms.AddEx(cp)

    End Sub

    Public Sub Show()
        If Me.Form IsNot Nothing Then
            Me.Form.Visible = True
        End If
    End Sub

#Region " Gestione della visualizzazione della form "

    ''' <summary>
    ''' Si occupa di impostare le caratteristiche della form
    ''' </summary>
    Private Sub SetForm()
        Me.SetControls()
        Me.SetUDSAndBind()
        Me.SetEventFilters()
        Me.AddHandlers()

        ' The form has no document modes, and the form-settings feature is turned off.
        Me.Form.SupportedModes = 0
        Me.Form.Settings.Enabled = False

        ' Editing controls start disabled, including the master restriction check box.
        ' MostraDatiUtente enables them once a user is displayed.
        Me.EnableControls(False)
        Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Enabled = False

    End Sub

    ''' <summary>
    ''' Imposta riferimenti agli oggetti dell'interfaccia
    ''' </summary>
    Private Sub SetControls()

        Me.grdUtenti = Me.Form.Items.Item(UID_grdUtenti).Specific
        Me.grdProprieta = Me.Form.Items.Item(UID_grdProprieta).Specific
        Me.grdBpInclusi = Me.Form.Items.Item(UID_grdBpInclusi).Specific
        Me.grdBpEsclusi = Me.Form.Items.Item(UID_grdBpEsclusi).Specific

        Me.chkAbilitaRestrizioni = Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Specific
        Me.chkIncludiBpNoProprieta = Me.Form.Items.Item(UID_chkIncludiBpNoProprieta).Specific

    End Sub

    ''' <summary>
    ''' Aggiunge campi utente temporanei e li collega agli oggetti dell'interfaccia
    ''' </summary>
    Private Sub SetUDSAndBind()
        ' Each check box is bound to a one-character user data source. MostraDatiUtente writes Y
        ' or N into these sources, and AggiornaDatiUtente reads back the Checked state.
        Common.AddOn.AddUDSAndBind(Me.Form, UID_chkAbilitaRestrizioni, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_chkIncludiBpNoProprieta, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    ''' <summary>
    ''' Imposta i filtri per gli eventi da gestire
    ''' </summary>
    Private Sub SetEventFilters()
        ' Registers all event types for this form type. RemoveFilters undoes this when the form
        ' unloads.
        Common.AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Rimuove i filtri eventi
    ''' </summary>
    Private Sub RemoveFilters()
        Common.AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub


    ''' <summary>
    ''' In questo metodo si provvede a recuperare le informazioni necessarie al corretto 
    ''' funzionamento della form
    ''' </summary>
    Private Sub SetData()
        Try
            ' Users grid rows and _WorkUsers are filled in the same loop, so row i and list entry
            ' i refer to the same user. No user data is loaded yet.
            Dim lstUtenti As IList(Of SAPbobsCOM.Users) = DAL.UsersDM.GetAllNonSuperusers()
            Me._WorkUsers = New List(Of WorkUser)
            Dim lstProprieta As IList(Of BO.CardProperties)
            Dim dt As SAPbouiCOM.DataTable

            ' carica griglia utenti
            dt = Me.grdUtenti.DataTable
            dt.Rows.Clear()
            ' Rows are allocated in one call and then filled by index. A list with zero entries
            ' leaves the grid empty.
            dt.Rows.Add(lstUtenti.Count)
            For i = 0 To lstUtenti.Count - 1
                dt.SetValue(UID_ColgrdUtenti_Id, i, lstUtenti(i).InternalKey)
                dt.SetValue(UID_ColgrdUtenti_Nome, i, lstUtenti(i).UserName)
                Dim tmp As New WorkUser(lstUtenti(i).InternalKey)
                Me._WorkUsers.Add(tmp)
            Next
            dt = Nothing
            ' The user list is handed back for COM release once its InternalKey and UserName
            ' values have been copied into the grid.
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(lstUtenti)

            ' carica griglia Gruppi/Proprieta'
            lstProprieta = DAL.CardPropertiesDM.GetAll()
            dt = Me.grdProprieta.DataTable
            dt.Rows.Clear()
            dt.Rows.Add(lstProprieta.Count)
            For i = 0 To lstProprieta.Count - 1
                dt.SetValue(UID_ColgrdProprieta_GroupCode, i, lstProprieta(i).GroupCode)
                dt.SetValue(UID_ColgrdProprieta_GroupName, i, lstProprieta(i).GroupName)
            Next
            dt = Nothing

        Catch ex As Exception
            ' A loading error is logged and shown, but the constructor carries on, so the form can
            ' still open with partly filled grids.
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Called on every resize event. Widths are fixed or derived from the client size. Example:
    ''' ClientHeight 600 and ClientWidth 1000 give a users grid 542 high. The included grid becomes
    ''' 600-261-130 = 209 high and (1000-216-50)/2 = 367 wide. The excluded grid then starts at
    ''' 236+367+12 = 615.
    ''' </summary>
    Private Sub ResizeForm()
        Me.Form.Freeze(True)

        With Me.Form.Items
            .Item(UID_grdUtenti).Width = 216
            .Item(UID_grdUtenti).Height = Me.Form.ClientHeight - 58

            .Item(UID_grdProprieta).Left = 236
            .Item(UID_grdProprieta).Height = 261
            .Item(UID_grdProprieta).Width = 530

            .Item(UID_chkIncludiBpNoProprieta).Top = 335

            .Item(UID_grdBpInclusi).Left = 236
            .Item(UID_grdBpInclusi).Height = Me.Form.ClientHeight - .Item(UID_grdProprieta).Height - 130
            .Item(UID_grdBpInclusi).Width = (Me.Form.ClientWidth - .Item(UID_grdUtenti).Width - 50) / 2

            ' Each label is kept 18 units above its grid, so it follows the grid when the grid
            ' moves.
            .Item(UID_lblBpInclusi).Top = .Item(UID_grdBpInclusi).Top - 18

            .Item(UID_grdBpEsclusi).Left = .Item(UID_grdBpInclusi).Left + .Item(UID_grdBpInclusi).Width + 12
            .Item(UID_grdBpEsclusi).Height = .Item(UID_grdBpInclusi).Height
            .Item(UID_grdBpEsclusi).Width = .Item(UID_grdBpInclusi).Width

            .Item(UID_lblBpEsclusi).Top = .Item(UID_grdBpInclusi).Top - 18
            .Item(UID_lblBpEsclusi).Left = .Item(UID_grdBpEsclusi).Left

            .Item(UID_Rectangle).Height = Me.Form.ClientHeight - 80
            .Item(UID_Rectangle).Width = Me.Form.ClientWidth - .Item(UID_grdUtenti).Width - 18
        End With

        ' Column widths are recomputed after the grid sizes change, still inside the freeze.
        Me.ResizeColumns()
        Me.Form.Freeze(False)
    End Sub

    Private Sub ResizeColumns()
        Me.grdUtenti.AutoResizeColumns()
        Me.grdProprieta.AutoResizeColumns()
        Me.grdBpInclusi.AutoResizeColumns()
        Me.grdBpEsclusi.AutoResizeColumns()

    End Sub


#End Region

#Region "Gestione eventi"

    ''' <summary>
    ''' Context menus are rebuilt on every right-click. On the before-action event, entries are
    ''' added for the grid under the mouse. On the after-action event, or on any other item, those
    ''' custom entries are removed again. This way each entry only ever appears for its own grid.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If (eventInfo.FormUID = Me.FormUniqueID) Then
            Try
                Dim mnu As SAPbouiCOM.Menus

                ' menu GRIGLIA UTENTE
                If (eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdUtenti AndAlso eventInfo.Row <> -1) Then
                    ' Copy and paste entries are appended to the submenus of menu "1280". Paste
                    ' appears only after something has been copied.
                    mnu = sboApp.Menus.Item("1280").SubMenus
                    mnu.Add(mdlCostantiUtente.UID_MY_MENU_COPYSETTINGS, "Copia autorizzazioni", SAPbouiCOM.BoMenuType.mt_STRING, 1)
                    If (_UtenteCopiato IsNot Nothing) Then
                        mnu.Add(mdlCostantiUtente.UID_MY_MENU_PASTESETTINGS, "Incolla autorizzazioni", SAPbouiCOM.BoMenuType.mt_STRING, 2)
                    End If
                    ' Right-clicking a user row also clicks its row header. That raises the same
                    ' item-pressed path as a left click, so the row becomes _SelectedUser before
                    ' copy or paste runs.
                    Me.grdUtenti.Columns.Item(UID_ColRowsHeader).Click(eventInfo.Row, False, SAPbouiCOM.BoMouseButton.mb_Left)
                Else
                    If (sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_COPYSETTINGS)) Then
                        sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_COPYSETTINGS)
                    End If
                    If (sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_PASTESETTINGS)) Then
                        sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_PASTESETTINGS)
                    End If
                End If

                ' menu GRIGLIA PROPRIETÀ
                If (eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdProprieta) Then
                    mnu = sboApp.Menus.Item("1280").SubMenus
                    mnu.Add(mdlCostantiUtente.UID_MY_MENU_SELECTALL, "Seleziona tutto", SAPbouiCOM.BoMenuType.mt_STRING, 1)
                    mnu.Add(mdlCostantiUtente.UID_MY_MENU_DESELECTALL, "Deseleziona tutto", SAPbouiCOM.BoMenuType.mt_STRING, 2)
                    mnu.Add(mdlCostantiUtente.UID_MY_MENU_INVERTSELECTION, "Inverti selezione", SAPbouiCOM.BoMenuType.mt_STRING, 3)
                Else
                    If (sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_SELECTALL)) Then
                        sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_SELECTALL)
                    End If
                    If (sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_DESELECTALL)) Then
                        sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_DESELECTALL)
                    End If
                    If (sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_INVERTSELECTION)) Then
                        sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_INVERTSELECTION)
                    End If
                End If

                ' menu GRIGLIE BP
                If (eventInfo.BeforeAction AndAlso (eventInfo.ItemUID = UID_grdBpInclusi Or eventInfo.ItemUID = UID_grdBpEsclusi)) Then
                    ' Menu "1293" is enabled only when the click hit a row, because the menu
                    ' handler removes _CurrentBpRow from the grid.
                    Me.Form.EnableMenu("1292", True)
                    Me.Form.EnableMenu("1293", eventInfo.Row <> -1)
                    Me._CurrentBpGridUID = eventInfo.ItemUID
                    Me._CurrentBpRow = eventInfo.Row
                Else
                    Me.Form.EnableMenu("1292", False)
                    Me.Form.EnableMenu("1293", False)
                    ' Cleared so that a stale grid or row is never used outside a right-click on a
                    ' partner grid.
                    Me._CurrentBpGridUID = ""
                    Me._CurrentBpRow = -1
                End If

            Catch ex As Exception
                sboApp.MessageBox(ex.ToString())
            End Try
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        ' Value kept between calls. The before-action branch records the first selected users row,
        ' or -1 when no row is selected.
        Static currentUserRow As Integer = -1

        ' Only menu events raised while this form is the selected one are handled.
        If (Me.Form.Selected) Then

            Try
                If (pVal.BeforeAction) Then
                    If (Me.grdUtenti.Rows.SelectedRows.Count > 0) Then
                        currentUserRow = Me.grdUtenti.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
                    Else
                        currentUserRow = -1
                    End If
                Else

                    Select Case pVal.MenuUID
                        Case mdlCostantiUtente.UID_MY_MENU_COPYSETTINGS
                            ' A cloned copy is kept, so later edits to the source user do not
                            ' change what is pasted.
                            Me._UtenteCopiato = Me._SelectedUser.Utente.ClonaUtente

                        Case mdlCostantiUtente.UID_MY_MENU_PASTESETTINGS
                            ' Paste builds a new WorkUser holding a clone of the copied settings,
                            ' with the target user's Id. It is marked loaded, so MostraDatiUtente
                            ' will not reload it from the database. It is also marked modified and
                            ' unsaved, so OK will write it. The new entry then replaces the old
                            ' entry for that Id in _WorkUsers.
                            Dim tmp As New WorkUser(Me._SelectedUser.Id)
                            tmp.Utente = Me._UtenteCopiato.ClonaUtente
                            tmp.Utente.Id = Me._SelectedUser.Id
                            tmp.Caricato = True
                            tmp.Modificato = True
                            tmp.Salvato = False
                            Dim x = (From U In Me._WorkUsers Where U.Id = Me._SelectedUser.Id).First
                            Me._WorkUsers.Remove(x)
                            Me._WorkUsers.Add(tmp)
                            Me.MostraDatiUtente(tmp.Id)
                            Me.ItemChanged()

                        Case "1292"
                            ' Appends one empty row to the grid that was right-clicked. No change
                            ' is flagged until a code is entered or chosen.
                            CType(Me.Form.Items.Item(Me._CurrentBpGridUID).Specific, SAPbouiCOM.Grid).DataTable.Rows.Add(1)
                            Exit Select

                        Case "1293"
                            ' Removes the row recorded at right-click time and flags the change.
                            CType(Me.Form.Items.Item(Me._CurrentBpGridUID).Specific, SAPbouiCOM.Grid).DataTable.Rows.Remove(Me._CurrentBpRow)
                            Me.ItemChanged()
                            Exit Select

                        Case mdlCostantiUtente.UID_MY_MENU_SELECTALL
                            Me.SelAllProperties(True)
                            Me.ItemChanged()

                        Case mdlCostantiUtente.UID_MY_MENU_DESELECTALL
                            Me.SelAllProperties(False)
                            Me.ItemChanged()

                        Case mdlCostantiUtente.UID_MY_MENU_INVERTSELECTION
                            Me.InvertSelProperties()
                            Me.ItemChanged()
                    End Select

                End If
            Catch ex As Exception
                sboApp.MessageBox(ex.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes Y or N into the Sel column of every property row, frozen so the grid redraws once.
    ''' The caller is responsible for flagging the change.
    ''' </summary>
    Private Sub SelAllProperties(ByVal sel As Boolean)
        Dim dt As SAPbouiCOM.DataTable

        Me.Form.Freeze(True)

        dt = Me.grdProprieta.DataTable
        For i = 0 To dt.Rows.Count - 1
            dt.SetValue(UID_ColgrdProprieta_Sel, i, IIf(sel, "Y", "N").ToString())
        Next
        dt = Nothing

        Me.Form.Freeze(False)
    End Sub

    ''' <summary>
    ''' Flips each row: Y becomes N, and any other value, including the F set by ClearUserData,
    ''' becomes Y. Example: Y, N, F becomes N, Y, Y.
    ''' </summary>
    Private Sub InvertSelProperties()
        Dim dt As SAPbouiCOM.DataTable

        Me.Form.Freeze(True)

        dt = Me.grdProprieta.DataTable
        For i = 0 To dt.Rows.Count - 1
            Dim sel As String = dt.GetValue(UID_ColgrdProprieta_Sel, i).ToString
            dt.SetValue(UID_ColgrdProprieta_Sel, i, IIf(sel = "Y", "N", "Y").ToString())
        Next
        dt = Nothing

        Me.Form.Freeze(False)
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' compare del form unique id fatto su pval.formUID perchè il valore della formUID in ingresso non è valorizzato per l'evento FORM_UNLOAD
        If (pVal.FormUID = Me.FormUniqueID) Then
            Try
                If (pVal.BeforeAction) Then
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED
                            ' evita il crash di sap alla pressione delle frecce di navigazione delle griglie
                        Case SAPbouiCOM.BoEventTypes.et_CLICK
                            ' A before-action click on a grid's column-title row (row -1) is
                            ' cancelled. Clicks on data rows pass through.
                            If (pVal.ItemUID = UID_grdUtenti OrElse pVal.ItemUID = UID_grdProprieta OrElse pVal.ItemUID = UID_grdBpInclusi OrElse pVal.ItemUID = UID_grdBpEsclusi) AndAlso pVal.Row = -1 Then
                                BubbleEvent = False
                            End If
                        Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                            If (Me._DatiModificati) Then
                                ' The message box returns the 1-based index of the pressed button,
                                ' so 2 means "No", and the close is cancelled.
                                If (sboApp.MessageBox("Uscire senza salvare?", 2, "Si", "No") = 2) Then BubbleEvent = False
                            End If
                    End Select
                Else
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                            Select Case pVal.ItemUID
                                Case UID_grdUtenti
                                    ' Only clicks on the users grid row header switch users. The
                                    ' outgoing user's grid edits are first written into its
                                    ' object, if it is marked modified. This is needed because
                                    ' MostraDatiUtente clears the grids before showing the new
                                    ' user.
                                    If (pVal.ColUID = UID_ColRowsHeader AndAlso pVal.Row > -1) Then
                                        Dim selected_user_id As Integer = Me.grdUtenti.DataTable.GetValue(UID_ColgrdUtenti_Id, pVal.Row)
                                        If Me._SelectedUser IsNot Nothing Then
                                            If (Me._SelectedUser.Modificato) Then Me.AggiornaDatiUtente(Me._SelectedUser.Utente)
                                        End If
                                        Me.MostraDatiUtente(selected_user_id)
                                    End If

                                Case UID_grdProprieta
                                    ' Clicking the Sel column marks the data as changed, but only
                                    ' while the properties grid is enabled. A click on the column
                                    ' title (row -1) also toggles every row through
                                    ' Manage_ColSel_Click.
                                    If (pVal.ColUID = UID_ColgrdProprieta_Sel) Then
                                        If (Me.Form.Items.Item(UID_grdProprieta).Enabled) Then
                                            Me.ItemChanged()
                                            If (pVal.Row = -1) Then
                                                Me.Manage_ColSel_Click()
                                            End If
                                        End If
                                    End If

                                Case UID_chkAbilitaRestrizioni
                                    ' The master check box enables or disables the remaining
                                    ' editing controls, based on its new state.
                                    Me.EnableControls(Me.chkAbilitaRestrizioni.Checked)
                                    Me.ItemChanged()

                                Case UID_chkIncludiBpNoProprieta
                                    Me.ItemChanged()

                                Case UID_cmdOK
                                    Me.Manage_cmdOK_Click()
                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_KEY_DOWN
                            Select Case pVal.ItemUID
                                Case UID_grdProprieta
                                    ' Pressing the space bar in the Sel column toggles a check, so
                                    ' it counts as a change, just like a click.
                                    If (pVal.ColUID = UID_ColgrdProprieta_Sel AndAlso pVal.CharPressed = Keys.Space) Then
                                        Me.ItemChanged()
                                    End If
                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                            ' The item event is treated as a choose-from-list event to reach
                            ' SelectedObjects and the list UID.
                            Dim pval_cfl As SAPbouiCOM.ChooseFromListEvent = pVal
                            If (Not pval_cfl.BeforeAction AndAlso Not pval_cfl.SelectedObjects Is Nothing) Then
                                If (pval_cfl.ChooseFromListUID = UID_CFL_INCLUSI) Then
                                    ' The code and name of the first chosen object are copied into
                                    ' the row the list was opened from.
                                    Me.grdBpInclusi.DataTable.SetValue(UID_ColgrdBpInclusi_CardCode, pval_cfl.Row, pval_cfl.SelectedObjects.GetValue(UID_ColgrdBpInclusi_CardCode, 0).ToString)
                                    Me.grdBpInclusi.DataTable.SetValue(UID_ColgrdBpInclusi_CardName, pval_cfl.Row, pval_cfl.SelectedObjects.GetValue(UID_ColgrdBpInclusi_CardName, 0).ToString)
                                    Me.ItemChanged()
                                ElseIf (pval_cfl.ChooseFromListUID = UID_CFL_ESCLUSI) Then
                                    Me.grdBpEsclusi.DataTable.SetValue(UID_ColgrdBpEsclusi_CardCode, pval_cfl.Row, pval_cfl.SelectedObjects.GetValue(UID_ColgrdBpEsclusi_CardCode, 0).ToString)
                                    Me.grdBpEsclusi.DataTable.SetValue(UID_ColgrdBpEsclusi_CardNAme, pval_cfl.Row, pval_cfl.SelectedObjects.GetValue(UID_ColgrdBpEsclusi_CardNAme, 0).ToString)
                                    Me.ItemChanged()
                                End If
                            End If

                        Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                            Select Case pVal.ItemUID
                                Case UID_grdBpInclusi, UID_grdBpEsclusi
                                    ' Typing into a partner grid counts as a change only when the
                                    ' cell value actually changed.
                                    If (pVal.ItemChanged) Then
                                        Me.ItemChanged()
                                    End If
                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                            ResizeForm()

                        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                            ' On unload the event filter and handlers are detached, so
                            ' application-wide events stop reaching this instance.
                            Me.RemoveFilters()
                            Me.RemoveHandlers()

                    End Select
                End If
            Catch ex As Exception
                ' Unfreezes first, because an exception thrown between Freeze(True) and
                ' Freeze(False) would otherwise leave the form frozen.
                Me.Form.Freeze(False)
                AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString())
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Central change hook. It marks the displayed user as modified and unsaved, so OK will
    ''' validate and save it. On the first change only, it sets the form-wide flag and relabels the
    ''' OK button, which then saves instead of closing.
    ''' </summary>
    Private Sub ItemChanged()
        If (Me._SelectedUser IsNot Nothing) Then
            Me._SelectedUser.Modificato = True
            Me._SelectedUser.Salvato = False
        End If
        If (Not Me._DatiModificati) Then
            Me._DatiModificati = True
            Dim button As SAPbouiCOM.Button = Me.Form.Items.Item(UID_cmdOK).Specific
            button.Caption = "Aggiornare"
        End If
    End Sub

    Private Sub EnableControls(ByVal enable As Boolean)
        ' Before disabling, focus is moved to txtFocus whenever an item is active, so it does not
        ' stay on one of the items disabled below.
        If (Not enable AndAlso Me.Form.ActiveItem <> "") Then
            Me.Form.ActiveItem = UID_txtFocus
        End If

        Me.Form.Items.Item(UID_grdProprieta).Enabled = enable
        Me.Form.Items.Item(UID_chkIncludiBpNoProprieta).Enabled = enable
        Me.Form.Items.Item(UID_grdBpInclusi).Enabled = enable
        Me.Form.Items.Item(UID_grdBpEsclusi).Enabled = enable
    End Sub

    ''' <summary>
    ''' An Id of -1 only clears the grids. Otherwise the user is loaded from the database the first
    ''' time it is shown, and the Caricato flag stops later reloads from discarding in-memory edits.
    ''' The grids and check boxes are then filled from that user's object.
    ''' </summary>
    Private Sub MostraDatiUtente(ByVal IdUtente As Integer)

        Me.ClearUserData()
        If (IdUtente <> -1) Then
            Me.Form.Freeze(True)

            Dim sel_user = From U In Me._WorkUsers Where U.Id = IdUtente
            If (sel_user.Count > 0) Then
                ' carica dati utente dal db
                If Not sel_user(0).Caricato Then
                    AddOn.StatusBarMsg("Caricamento dati utente in corso...", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    sel_user(0).Utente = DAL.UtenteDM.GetByKey(IdUtente)
                    AddOn.StatusBarMsg("Dati utente caricati.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                    sel_user(0).Caricato = True
                End If
                Me._SelectedUser = sel_user(0)

                Dim o As BO.Utente = sel_user(0).Utente

                ' controlli
                AddOn.SetUdsValue(Me.Form, UID_chkAbilitaRestrizioni, IIf(o.AbilitaRestrizioniBp, "Y", "N").ToString())
                ' griglia proprieta'/gruppi
                With Me.grdProprieta.DataTable
                    ' The array index is used directly as the grid row. Only true entries are
                    ' written, since ClearUserData has already cleared every row.
                    For i = o.BpProprieta.GetLowerBound(0) To o.BpProprieta.GetUpperBound(0)
                        If (o.BpProprieta(i)) Then
                            .SetValue(UID_ColgrdProprieta_Sel, i, "Y")
                        End If
                    Next
                End With

                ' includi bp senza proprieta'/gruppi
                AddOn.SetUdsValue(Me.Form, UID_chkIncludiBpNoProprieta, IIf(o.IncludiBpNoProprieta, "Y", "N").ToString())

                ' One partner business object is reused for all name lookups and released
                ' afterwards.
                Dim bp As SAPbobsCOM.BusinessPartners = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

                ' griglia bp inclusi
                With Me.grdBpInclusi.DataTable
                    .Rows.Add(o.BpInclusi.Count)
                    For i = 0 To o.BpInclusi.Count - 1
                        .SetValue(UID_ColgrdBpInclusi_CardCode, i, o.BpInclusi(i))
                        ' If a stored code is not found, the row keeps its code with an empty
                        ' name. The existence check on save reports it.
                        If (bp.GetByKey(o.BpInclusi(i))) Then
                            .SetValue(UID_ColgrdBpInclusi_CardName, i, bp.CardName)
                        End If
                    Next
                End With

                ' griglia bp esclusi
                With Me.grdBpEsclusi.DataTable
                    .Rows.Add(o.BpEsclusi.Count)
                    For i = 0 To o.BpEsclusi.Count - 1
                        .SetValue(UID_ColgrdBpEsclusi_CardCode, i, o.BpEsclusi(i))
                        If (bp.GetByKey(o.BpEsclusi(i))) Then
                            .SetValue(UID_ColgrdBpEsclusi_CardNAme, i, bp.CardName)
                        End If
                    Next
                End With

                PRINOFEN.Common.AppFX.Utils.ComUtils.Release(bp)

                ' Editing controls follow the user's restriction flag. The master check box is
                ' enabled here because SetForm left it disabled until a user was shown.
                Me.EnableControls(o.AbilitaRestrizioniBp)
                Me.Form.Items.Item(UID_chkAbilitaRestrizioni).Enabled = True
            End If

            Me.Form.Freeze(False)
        End If
    End Sub

    ''' <summary>
    ''' Resets the form between users. Every Sel value becomes F, which AggiornaDatiUtente reads as
    ''' unselected because only Y counts. Both partner grids are emptied.
    ''' </summary>
    Private Sub ClearUserData()
        Dim dt As SAPbouiCOM.DataTable

        Me.Form.Freeze(True)

        dt = Me.grdProprieta.DataTable
        For i = 0 To dt.Rows.Count - 1
            dt.SetValue(UID_ColgrdProprieta_Sel, i, "F")
        Next
        dt = Nothing

        Me.grdBpInclusi.DataTable.Rows.Clear()
        Me.grdBpEsclusi.DataTable.Rows.Clear()

        Me.Form.Freeze(False)
    End Sub

#End Region

#Region "Gestione griglie"

    ''' <summary>
    ''' Copies the on-screen state into the given user object, and is the only place grid edits
    ''' reach the object. Property row i sets BpProprieta(i), so the array needs at least as many
    ''' entries as the grid has rows. Partner codes are trimmed and upper-cased, and blank rows are
    ''' dropped. Example: rows " c001 ", "", "C002" give C001 and C002.
    ''' </summary>
    Private Sub AggiornaDatiUtente(ByVal o As BO.Utente)

        ' abilita restrizioni
        o.AbilitaRestrizioniBp = Me.chkAbilitaRestrizioni.Checked

        ' includi bp senza proprieta'/gruppi
        o.IncludiBpNoProprieta = Me.chkIncludiBpNoProprieta.Checked

        ' proprieta'
        With Me.grdProprieta.DataTable
            For i = 0 To .Rows.Count - 1
                o.BpProprieta(i) = (CStr(.GetValue(UID_ColgrdProprieta_Sel, i)) = "Y")
            Next
        End With

        ' bp inclusi
        o.BpInclusi.Clear()
        With Me.grdBpInclusi.DataTable
            For i = 0 To .Rows.Count - 1
                Dim tmp As String = CStr(.GetValue(UID_ColgrdBpInclusi_CardCode, i)).Trim()
                If (tmp <> "") Then
                    o.BpInclusi.Add(tmp.ToUpper())
                End If
            Next
        End With

        ' bp esclusi
        o.BpEsclusi.Clear()
        With Me.grdBpEsclusi.DataTable
            For i = 0 To .Rows.Count - 1
                Dim tmp As String = CStr(.GetValue(UID_ColgrdBpEsclusi_CardCode, i)).Trim()
                If (tmp <> "") Then
                    o.BpEsclusi.Add(tmp.ToUpper())
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Checks each loaded and modified user in list order, and stops at the first problem. The
    ''' order is: duplicates among included codes, then duplicates among excluded codes, then codes
    ''' present in both lists, then codes that do not exist as partners. On failure it shows a
    ''' status-bar error, brings the offending user on screen and returns False. Nothing is saved in
    ''' that case.
    ''' </summary>
    Private Function ControllaDati(ByVal lista As IList(Of WorkUser)) As Boolean

        For Each u In lista
            If (u.Caricato AndAlso u.Modificato) Then
                Dim o As BO.Utente = u.Utente

                ' bp monitorati
                ' ------------------------------
                ' cerca bp ripetuti nella lista dei bp inclusi
                '
                Dim bn_ripetuti = From BpIncluso In o.BpInclusi _
                                    Group By c = BpIncluso Into Group _
                                    Where Group.Count > 1

                If (bn_ripetuti.Count > 0) Then
                    AddOn.StatusBarMsg("Il bp " & bn_ripetuti(0).c & " appare più volte nella lista dei Bp inclusi.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Me.SelezionaUtenteInGriglia(u.Id)
                    Return False
                End If

                ' cerca bp ripetuti nella lista dei bp esclusi
                '
                Dim bp_esclusi_ripetuti = From BpIncluso In o.BpEsclusi _
                                    Group By c = BpIncluso Into Group _
                                    Where Group.Count > 1

                If (bp_esclusi_ripetuti.Count > 0) Then
                    AddOn.StatusBarMsg("Il bp " & bp_esclusi_ripetuti(0).c & " appare più volte nella lista dei Bp esclusi.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Me.SelezionaUtenteInGriglia(u.Id)
                    Return False
                End If

                ' cerca bp presenti nella lista dei bp inclusi e tra quelli dei bp esclusi
                '
                Dim bp_presenti = From BpIncluso In o.BpInclusi _
                                  Join BpEscluso In o.BpEsclusi On BpIncluso Equals BpEscluso

                If (bp_presenti.Count > 0) Then
                    AddOn.StatusBarMsg("Il bp " & bp_presenti(0).BpIncluso & " è indicato sia nella lista dei bp inclusi che dei bp esclusi.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Me.SelezionaUtenteInGriglia(u.Id)
                    Return False
                End If


                ' controlla esistenza bp
                Dim bp As SAPbobsCOM.BusinessPartners = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
                ' inclusi
                For Each cd As String In o.BpInclusi
                    ' Each code must be found through GetByKey. The shared business object is
                    ' released before the early return as well as after both loops.
                    If (Not bp.GetByKey(cd)) Then
                        AddOn.StatusBarMsg("Il bp " & cd & " non esiste.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(CType(bp, Object))
                        Me.SelezionaUtenteInGriglia(u.Id)
                        Return False
                    End If
                Next
                ' esclusi
                For Each cd As String In o.BpEsclusi
                    If (Not bp.GetByKey(cd)) Then
                        AddOn.StatusBarMsg("Il bp " & cd & " non esiste.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(CType(bp, Object))
                        Me.SelezionaUtenteInGriglia(u.Id)
                        Return False
                    End If
                Next
                PRINOFEN.Common.AppFX.Utils.ComUtils.Release(bp)

            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Searches the users grid for the row whose Id column matches, selects that row and redisplays
    ''' the user.
    ''' </summary>
    Private Sub SelezionaUtenteInGriglia(ByVal idUtente As Integer)
        With Me.grdUtenti.DataTable
            For i = 0 To .Rows.Count - 1
                If (CInt(.GetValue(UID_ColgrdUtenti_Id, i)) = idUtente) Then
                    Me.grdUtenti.Rows.SelectedRows.Clear()
                    Me.grdUtenti.Rows.SelectedRows.Add(i)
                    Me.MostraDatiUtente(idUtente)
                End If
            Next
        End With
    End Sub


    ''' <summary>
    ''' Toggles the whole Sel column from its title. If any row is Y, every row is cleared;
    ''' otherwise every row is set. Example: Y, N, N becomes all N, and all N becomes all Y.
    ''' </summary>
    Private Sub Manage_ColSel_Click()
        Dim do_select As Boolean = True
        Dim dt As SAPbouiCOM.DataTable

        Me.Form.Freeze(True)

        dt = Me.grdProprieta.DataTable
        For i = 0 To dt.Rows.Count - 1
            If dt.GetValue(UID_ColgrdProprieta_Sel, i).ToString = "Y" Then
                do_select = False
                Exit For
            End If
        Next
        dt = Nothing

        Me.SelAllProperties(do_select)

        Me.Form.Freeze(False)
    End Sub

    Private Sub Manage_cmdOK_Click()
        ' With no pending changes, OK simply closes the form.
        If (Not Me._DatiModificati) Then
            Me.Close()
            Return
        End If

        Try
            If (Me._SelectedUser IsNot Nothing) Then
                ' The displayed user's grid edits are written into its object first, so validation
                ' and saving see them.
                Me.AggiornaDatiUtente(Me._SelectedUser.Utente)
            End If

            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            ' If validation fails, no user is written and the dirty flag stays set.
            If (Me.ControllaDati(Me._WorkUsers)) Then
                For Each u In Me._WorkUsers
                    ' Only users changed since their last save are written. Caricato = False, set
                    ' for every saved user except the one on screen, makes the next selection
                    ' reload the user from the database.
                    If (u.Modificato And Not u.Salvato) Then
                        ' If an exception occurs partway, the users saved before it are already
                        ' marked Salvato, so a retry writes only the rest.
                        DAL.UtenteDM.SalvaBp(u.Utente)
                        u.Caricato = (u Is Me._SelectedUser)
                        u.Modificato = False
                        u.Salvato = True
                    End If
                Next

                Me._DatiModificati = False

                ' ricarica CurrentUser, poiche' contiene le impostazioni
                ' del BP
                CurrentUser = DAL.UtenteDM.GetByKey(Company.UserSignature)

                ' After a successful save the button goes back to OK, matching the cleared dirty
                ' flag.
                Dim button As SAPbouiCOM.Button = Me.Form.Items.Item(UID_cmdOK).Specific
                button.Caption = "OK"

                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante il salvataggio.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString())
        End Try
    End Sub

    Public Sub Close()
        Me.Form.Close()
    End Sub

#End Region

#Region " Classi per la gestione di utenti "

    ''' <summary>
    ''' Per-user working state, keyed by InternalKey. Utente is Nothing until the user is first
    ''' shown, or a settings clone is pasted. Caricato means Utente holds loaded or pasted data.
    ''' Modificato and Salvato control which users are validated and written on OK.
    ''' </summary>
    Private Class WorkUser
        Public Id As Integer
        Public Utente As BO.Utente
        Public Caricato As Boolean
        Public Modificato As Boolean
        Public Salvato As Boolean

        Public Sub New(ByVal newId As Integer)
            Me.Id = newId
            Me.Utente = Nothing
            Me.Caricato = False
            Me.Modificato = False
            Me.Salvato = False
        End Sub
    End Class

#End Region

End Class
