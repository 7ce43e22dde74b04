' Edits the group VAT settlement parameters. The header fields are bound through UDS to
' TABLE_NAME, and a matrix of controlled companies is bound to the TABLE_NAME_SOCIETA
' DBDataSource. The constructor builds the form, and SetForm then wires bindings, controls and
' combos in a fixed order. The add and remove buttons and the password double-click change
' DbDsSocieta directly, reload the matrix and force update mode through SetFormToUpdateMode.
' Before an update, FormToEntity copies the form into ParLiqIvaGrp so validation can cancel the
' save; after an update or load, the entity is replaced with the one reloaded into
' Servizi.Context.
Option Explicit On

Imports System.Collections.Generic
Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi

Partial Friend Class frmParametriLiquidazioneIvaDiGruppo
    Inherits VELLANIA.Common.UI.B1BaseUserForm

    ''' <summary>
    ''' These field names of TABLE_NAME are bound to header controls in SetUDSAndBind and read back
    ''' by FormToEntity through the same names.
    ''' </summary>
    Const UDF_TipoSocieta As String = "U_TipoSoc"
    Const UDF_CreditoPrecedente As String = "U_CreditoPrec"
    Const UDF_UltimaPaginaPrecedente As String = "U_UltPagPrec"

    ''' <summary>
    ''' Declared WithEvents so that mtxSocieta_DoubleClickAfter can handle double-clicks on the
    ''' password column.
    ''' </summary>
    Private WithEvents mtxSocieta As SAPbouiCOM.Matrix

    Private colNomeDbSocietaSql As SAPbouiCOM.Column
    Private colPasswordB1Fake As SAPbouiCOM.Column 'Colonna (non bound) utilizzata come "surrogato" della reale, per poter mascherare l'input della password
    ''' <summary>
    ''' Bound to UDF_PasswordB1 and hidden in SetMtxSocietaColumns, it holds the encrypted value
    ''' written by the double-click handler.
    ''' </summary>
    Private colPasswordB1Reale As SAPbouiCOM.Column

    ''' <summary>
    ''' Backing store of the matrix rows; record index is always the 1-based matrix row minus one.
    ''' </summary>
    Private DbDsSocieta As SAPbouiCOM.DBDataSource
    ''' <summary>
    ''' Filled by FormToEntity before validation and verification, and replaced by the Context
    ''' instance after each data load or update.
    ''' </summary>
    Private ParLiqIvaGrp As ParametriLiquidazioneIvaDiGruppo

    Sub New()
        Try
            'Creazione maschera
            Me.CreateForm(mdlCostantiUtente.FORM_TYPE_PARAMETRI_LIQUIDAZIONE_IVA_DI_GRUPPO, My.Resources.ParametriLiquidazioneIvaDiGruppo, SAPbouiCOM.BoFormModality.fm_None, CODICE_UDO)
            ' Freezing avoids redraws while SetForm builds the form; if an exception is raised
            ' before the unfreeze, the Catch closes the form instead.
            Me.Form.Freeze(True)

            'Caricamento strutture UDS
            SetForm()

            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
            Me.Form.Freeze(False)

        Catch ex As Exception
            ' Shows the full exception text, then closes the form only if CreateForm got far
            ' enough to create it.
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FormType, ex.ToString()), 1, "Ok", "", "")
            If Me.Form IsNot Nothing Then
                Me.Close()
            End If
        End Try
    End Sub

    Private Sub SetForm()
        Me.Form.EnableMenu("6913", False)
        Me.Form.EnableMenu("4870", False)
        ' Restricts the form's automatic modes to OK.
        Me.Form.SupportedModes = SAPbouiCOM.BoAutoFormMode.afm_Ok
        Me.Form.Settings.Enabled = False
        ' Order matters: SetUDSAndBind assigns DbDsSocieta, SetControls sets column visibility,
        ' and LoadCombos relies on that visibility to decide which column to fill.
        SetUDSAndBind()
        SetControls()
        SetLabelsTextStyle()
        SetPickers()
        SetBrowser()
        LoadCombos()
    End Sub

    Private Sub SetPickers()

    End Sub

    Private Sub SetControls()
        ' The Code field is hidden and disabled, but it still serves as the BrowseBy key set in
        ' SetBrowser.
        txtCode = Me.Form.Items.Item(UID_txtCode).Specific
        txtCode.Item.Enabled = False
        txtCode.Item.Visible = False

        cboTipoSocieta = Me.Form.Items.Item(UID_cboTipoSocieta).Specific
        txtUltimaPaginaPrec = Me.Form.Items.Item(UID_txtUltimaPaginaPrec).Specific

        mtxSocieta = Me.Form.Items.Item(UID_MtxSocieta).Specific

        colNomeDbSocietaSql = mtxSocieta.Columns.Item(UID_ColNomeDBSocietaSql)
        colPasswordB1Fake = mtxSocieta.Columns.Item(UID_ColPasswordB1Fake)
        colPasswordB1Reale = mtxSocieta.Columns.Item(UID_ColPasswordB1Reale)

        SetMtxSocietaColumns()
    End Sub

    Private Sub SetMtxSocietaColumns()
        With mtxSocieta.Columns
            ' Both name columns bind to the same UDF, so only one is shown: the HANA column on
            ' HANA, the SQL column otherwise. Only the SQL column receives a database list in
            ' LoadComboNomeDbSocieta.
            If Servizi.Context.IsHana Then
                .Item(UID_ColNomeDBSocietaSql).Visible = False
                .Item(UID_ColNomeDBSocietaHana).Visible = True
                .Item(UID_ColNomeDBSocietaHana).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_NomeDbSocieta)
            Else
                .Item(UID_ColNomeDBSocietaSql).Visible = True
                .Item(UID_ColNomeDBSocietaHana).Visible = False
                .Item(UID_ColNomeDBSocietaSql).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_NomeDbSocieta)
            End If

            .Item(UID_ColDataInizioAdesione).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_DataInizioAdesione)
            .Item(UID_ColDataFineAdesione).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_DataFineAdesione)
            .Item(UID_ColCodiceUtenteB1).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_CodiceUtenteB1)
            ' The real password column stays bound but hidden; users set it only through the
            ' visible surrogate column by double-clicking.
            .Item(UID_ColPasswordB1Reale).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_PasswordB1)

            .Item(UID_ColPasswordB1Reale).Visible = False
        End With
    End Sub

    Private Sub SetLabelsTextStyle()
        Me.Form.Items.Item(UID_lblSocietaControllate).TextStyle = SAPbouiCOM.BoTextStyle.ts_UNDERLINE
    End Sub

    Private Sub SetUDSAndBind()
        ' Each call links a form item to a field of TABLE_NAME, with "Code" as the record key used
        ' for browsing.
        AddOn.AddUDSAndBind(Me.Form, UID_txtCode, TABLE_NAME, "Code")
        AddOn.AddUDSAndBind(Me.Form, UID_cboTipoSocieta, TABLE_NAME, UDF_TipoSocieta)
        AddOn.AddUDSAndBind(Me.Form, UID_txtCreditoPrecedente, TABLE_NAME, UDF_CreditoPrecedente)
        AddOn.AddUDSAndBind(Me.Form, UID_txtUltimaPaginaPrec, TABLE_NAME, UDF_UltimaPaginaPrecedente)

        ' The DBDataSource is retrieved from the form definition, not added here, so it must
        ' already exist there.
        DbDsSocieta = Me.Form.DataSources.DBDataSources.Item(TABLE_NAME_SOCIETA)
    End Sub

    Private Sub SetBrowser()
        Me.Form.DataBrowser.BrowseBy = UID_txtCode
    End Sub

    Private Sub LoadCombos()
        LoadComboTipoSocieta()
        LoadComboNomeDbSocieta()
    End Sub

    Private Sub LoadComboTipoSocieta()
        With cboTipoSocieta.ValidValues
            ' These codes must match the cases in StringToTipoSocieta, or FormToEntity throws when
            ' reading the combo.
            .Add("N", "Non partecipante")
            .Add("C", "Controllata")
            .Add("T", "Controllante")
        End With
    End Sub

    Private Sub LoadComboNomeDbSocieta()
        ' Filled only when the SQL Server column is visible; on HANA the name column gets no valid
        ' values here.
        If colNomeDbSocietaSql.Visible Then
            With colNomeDbSocietaSql.ValidValues
                ' Each tuple's key becomes the stored value and its value becomes the description
                ' shown.
                Dim dbList As IList(Of (key As String, value As String)) = AddOn.GetDbList()
                For Each database In dbList
                    .Add(database.key, database.value)
                Next
            End With
        End If
    End Sub

    Public Overrides Sub Show()
        MyBase.Show()
        Try
            ' Activates menu 1291, the last-record navigation per the comments below, and then
            ' disables all navigation so the user stays on that record. Any failure here closes
            ' the form.
            AddOn.sboApp.ActivateMenuItem("1291")
            DisabilitaFreccieNavigazioneForm()
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
            Me.Close()
        End Try
    End Sub

    Private Sub SetColumnsWidth()

    End Sub

    Private Sub DisabilitaFreccieNavigazioneForm()
        Me.Form.EnableMenu("1290", False) 'navigazione primo
        Me.Form.EnableMenu("1289", False) 'navigazione indietro
        Me.Form.EnableMenu("1288", False) 'navigazione in avanti
        Me.Form.EnableMenu("1291", False) 'navigazione ultimo
    End Sub

    ''' <summary>
    ''' Routes presses of the three buttons to their handlers; exceptions are shown and logged
    ''' instead of propagating to the UI event loop.
    ''' </summary>
    Private Sub frmParametriLiquidazioneIvaDiGruppo_AfterItemAction(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles Me.AfterItemAction
        Try
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdAggiungiSocieta
                            Manage_cmdAggiungiSocieta_Click()
                        Case UID_cmdRimuoviSocieta
                            Manage_cmdRimuoviSocieta_Click()
                        Case UID_cmdVerificaConfigurazione
                            Manage_cmdVerificaConfigurazione_Click()
                    End Select
                Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                    SetColumnsWidth()
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Setting bubbleEvent to False cancels the save, both when validation fails and when any
    ''' exception occurs.
    ''' </summary>
    Private Sub frmParametriLiquidazioneIvaDiGruppo_BeforeFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef bubbleEvent As Boolean) Handles Me.BeforeFormDataEvent
        Try
            Select Case businessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                    'Validazione dei dati parametri editabili dall'utente
                    FormToEntity()
                    Dim messaggioErrore As String = ""
                    If Not ServiziParametriLiquidazioneIvaDiGruppo.Valida(ParLiqIvaGrp, messaggioErrore) Then
                        AddOn.sboApp.MessageBox(messaggioErrore, 1, "Ok", "", "")
                        bubbleEvent = False
                    End If
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
            bubbleEvent = False
        End Try
    End Sub

    ''' <summary>
    ''' After a save or load, the Context is reloaded, so ParLiqIvaGrp always matches the persisted
    ''' record.
    ''' </summary>
    Private Sub frmParametriLiquidazioneIvaDiGruppo_AfterFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo) Handles Me.AfterFormDataEvent
        Try
            Select Case businessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE, SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    'Ricarica Context
                    Servizi.Context.LoadParametriLiquidazioneIvaDiGruppo()
                    'Aggiornamento dati in entity
                    ParLiqIvaGrp = Servizi.Context.ParametriLiquidazioneIvaDiGruppo
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    Private Sub mtxSocieta_DoubleClickAfter(sboObject As Object, pVal As SAPbouiCOM.SBOItemEventArg) Handles mtxSocieta.DoubleClickAfter
        Try
            ' Only data rows of the surrogate column react, and the DBDataSource offset is Row
            ' minus one: for example, row 2 reads record 1.
            If pVal.ColUID = UID_ColPasswordB1Fake AndAlso pVal.Row > 0 Then
                Dim codiceUtenteB1 As String = DbDsSocieta.GetValue(UDF_CodiceUtenteB1, pVal.Row - 1)
                Dim password As String = UiUtils.InputBox(String.Format("Inserire la password dell'utente {0}", codiceUtenteB1), "Password", "", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 254, True, "")
                ' An empty or blank entry cancels, so this dialog cannot clear an existing
                ' password.
                If String.IsNullOrWhiteSpace(password) Then
                    AddOn.StatusBarMsg("Operazione annullata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Else
                    ' Flushes the other cells' pending edits to the data source first, because the
                    ' reload below would otherwise overwrite them.
                    mtxSocieta.FlushToDataSource()
                    Dim cryptoService As New Common.Servizi.ServiziCrittografia("<ENCRYPTION_KEY>")
                    ' Only the encrypted text is written to the data source; the matrix is then
                    ' reloaded to show it, and the form is pushed into update mode so the save
                    ' persists it.
                    password = cryptoService.EncryptData(password)
                    DbDsSocieta.SetValue(UDF_PasswordB1, pVal.Row - 1, password)
                    ReloadMtxSocietaFormDataSource()
                    SetFormToUpdateMode()
                End If
            End If
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    Private Sub Manage_cmdAggiungiSocieta_Click()
        ' Appends a record at index Size and a matrix row at the end. For example, with Size 2,
        ' record 2 is added, Offset becomes 2, and focus goes to matrix row 3.
        Me.Form.Freeze(True)
        Try
            With DbDsSocieta
                .InsertRecord(.Size)
                .Offset = .Size - 1
                mtxSocieta.AddRow(1, -1)
                SetFormToUpdateMode()
                mtxSocieta.SetCellFocus(mtxSocieta.RowCount, GetFirstVisibleColumnIndex(mtxSocieta))
            End With
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the 1-based index of the first visible column, or 1 if none is visible. For example,
    ''' if column 1 is hidden and column 2 is visible, it returns 2.
    ''' </summary>
    Private Shared Function GetFirstVisibleColumnIndex(mtx As SAPbouiCOM.Matrix) As Integer
        Dim columnsCount As Integer = mtx.Columns.Count
        For i As Integer = 1 To columnsCount
            If mtx.Columns.Item(i).Visible Then
                Return i
            End If
        Next
        Return 1
    End Function

    Private Sub Manage_cmdRimuoviSocieta_Click()
        ' Gets the first selected matrix row (1-based), or -1 when nothing is selected; only that
        ' row is removed. For example, selecting row 3 removes record 2.
        Dim rowIndex As Integer = mtxSocieta.GetNextSelectedRow(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
        If rowIndex <> -1 Then
            ' The flush must precede RemoveRecord so that edits to the remaining rows survive the
            ' reload.
            mtxSocieta.FlushToDataSource()
            DbDsSocieta.RemoveRecord(rowIndex - 1)
            ReloadMtxSocietaFormDataSource()
            SetFormToUpdateMode()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the matrix after its DBDataSource was changed directly, frozen to avoid flicker.
    ''' </summary>
    Private Sub ReloadMtxSocietaFormDataSource()
        Me.Form.Freeze(True)
        Try
            mtxSocieta.LoadFromDataSourceEx(False)
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub SetFormToUpdateMode()
        Me.Form.Freeze(True)
        ' The original value is captured before the Try so the Finally can restore it; the
        ' temporary "-1" only serves to trigger the mode change.
        Dim ultimaPaginaPrecOrig As String = txtUltimaPaginaPrec.Value
        Try
            'Cambio valore di "Ultima pagina stampata precedente" per forzare il passaggio a
            'modalita' "Update" (necessario per permettere l'aggiornamento dei dati sulle 
            'tabelle utente via formDataSource)
            txtUltimaPaginaPrec.Value = "-1"
        Finally
            txtUltimaPaginaPrec.Value = ultimaPaginaPrecOrig
            txtUltimaPaginaPrec.Active = False 'Per disattivare la modifica automatica della modalita' della form 
            '(in quanto i valori in matrice vanno modificati non tramite griglia ma attraverso il pulsante dedicato)

            Me.Form.ActiveItem = UID_MtxSocieta 'Evita che venga attivato "Ultima pagina precedente", che causerebbe 
            'il passaggio della form in "Update mode" 
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub Manage_cmdVerificaConfigurazione_Click()
        Try
            ' Verification runs only on saved data; pending changes in update mode are rejected
            ' with a status message.
            If Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE Then
                AddOn.StatusBarMsg("E' necessario salvare le modifiche pendenti prima di effettuare il test della connessione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Else
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                FormToEntity()
                ' Failures are expected as exceptions: a ValidationException is shown in a message
                ' box after clearing the "in progress" message, and the success message is reached
                ' only when no exception is thrown.
                ServiziParametriLiquidazioneIvaDiGruppo.VerificaConfigurazioneSocietaControllate(ParLiqIvaGrp)
                AddOn.StatusBarMsg("Test connessione superato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch validationEx As Servizi.ValidationException
            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
            AddOn.sboApp.MessageBox(validationEx.Message, 1, "Ok", "", "")
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    Private Sub FormToEntity()
        ' Header values are read from the bound UDS data, not from the controls' displayed text.
        ParLiqIvaGrp.TipoSocieta = StringToTipoSocieta(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_cboTipoSocieta))
        ParLiqIvaGrp.CreditoPrecedente = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCreditoPrecedente))
        ParLiqIvaGrp.UltimaPaginaPrecedente = AddOn.UdsStringToInteger(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtUltimaPaginaPrec), 0)

        ' The list is rebuilt from scratch so that removed rows do not linger; it stays empty when
        ' the matrix has no rows, whatever the data source size.
        ParLiqIvaGrp.SocietaControllate.Clear()
        If mtxSocieta.RowCount > 0 Then
            For rowIndex As Integer = 0 To DbDsSocieta.Size - 1
                Dim societaControllata As New ParametriLiquidazioneIvaDiGruppo.SocietaControllata
                With societaControllata
                    .NomeDatabase = DbDsSocieta.GetValue(UDF_NomeDbSocieta, rowIndex)
                    Dim dataInizioAdesione As String = DbDsSocieta.GetValue(UDF_DataInizioAdesione, rowIndex)
                    ' Empty dates are left unset on the entity rather than converted.
                    If Not String.IsNullOrWhiteSpace(dataInizioAdesione) Then
                        .DataInizioAdesione = AddOn.StringToDate(dataInizioAdesione)
                    End If
                    Dim dataFineAdesione As String = DbDsSocieta.GetValue(UDF_DataFineAdesione, rowIndex)
                    If Not String.IsNullOrWhiteSpace(dataFineAdesione) Then
                        .DataFineAdesione = AddOn.StringToDate(dataFineAdesione)
                    End If
                    .CodiceUtenteB1 = DbDsSocieta.GetValue(UDF_CodiceUtenteB1, rowIndex)
                    ' The password is copied in its encrypted, stored form.
                    .PasswordB1 = DbDsSocieta.GetValue(UDF_PasswordB1, rowIndex)
                End With
                ParLiqIvaGrp.SocietaControllate.Add(societaControllata)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps the combo codes to the enum; any other value, including empty, throws, which makes the
    ''' save handler cancel or the verify handler report the error.
    ''' </summary>
    Private Function StringToTipoSocieta(value As String) As ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta
        Select Case value
            Case "N"
                Return ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.NonPartecipante
            Case "C"
                Return ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllata
            Case "T"
                Return ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllante
            Case Else
                Throw New ValidationException(String.Format("Tipo società '{0}' non supportato.", value))
        End Select
    End Function
End Class
