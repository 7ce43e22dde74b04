' Builds and runs a modal dialog that turns a set of accrual/deferral rows into provisional
' journal entries: a closing entry always, and an opening entry when the user asks for one. The
' constructor creates the form from an XML resource. It binds every input to a user data source,
' wires events and presets the closing date and series. The item event handler keeps the owner
' form blocked, reloads series when a date changes, fills accounts from the pickers and starts
' generation on OK. A timer re-shows the progress message while the service calls run, and success
' closes the form before raising PrimeNotaGenerate.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO

Partial Friend Class frmRateiRiscontiGeneraPrimaNota

#Region "Definizioni"

    ''' <summary>
    ''' Used both as the form type at creation and as the key for adding and removing event filters,
    ''' so every open instance of this dialog shares one filter.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_RATEI_RISCONTI_GENERA_PN

    ''' <summary>
    ''' Item UIDs must match the items declared in the RateiRiscontiGeneraPN XML resource, or
    ''' Form.Items.Item fails in SetControls and binding.
    ''' </summary>
    Private Const UID_txtDataPnChiusura As String = "txtDataCh"
    Private Const UID_cboSeriePnChiusura As String = "cboSerieCh"
    Private Const UID_chkGeneraPnApertura As String = "chkGenerAp"
    Private Const UID_txtDataPnApertura As String = "txtDataAp"
    Private Const UID_cboSeriePnApertura As String = "cboSerieAp"
    Private Const UID_txtContoRiscontoAttivo As String = "txtConto"
    Private Const UID_txtContoRiscontoPassivo As String = "txtContoPa"
    Private Const UID_chkApplicaDicituraPN As String = "23"
    Private Const UID_txtOsservazioni As String = "21"
    Private Const UID_cmdOk As String = "cmdOk"
    Private Const UID_cmdHelp As String = "22"

    ''' <summary>
    ''' UIDs of the two choose-from-list objects defined in the form XML; they are linked to the
    ''' account fields in SetPickers and filtered in SetCflsConditions.
    ''' </summary>
    Private Const UID_CflContoAttivo As String = "CFL_Conto"
    Private Const UID_CflContoPassivo As String = "CFL_ContPa"

    Private cboSeriePnChiusura As SAPbouiCOM.ComboBox
    Private cboSeriePnApertura As SAPbouiCOM.ComboBox
    Private txtContoRiscontoAttivo As SAPbouiCOM.EditText
    Private txtContoRiscontoPassivo As SAPbouiCOM.EditText
    Private txtDataPnApertura As SAPbouiCOM.EditText
    Private txtDataPnChiusura As SAPbouiCOM.EditText
    Private chkGeneraPnApertura As SAPbouiCOM.CheckBox
    Private chkApplicaDicituraPN As SAPbouiCOM.CheckBox
    Private txtOsservazioni As SAPbouiCOM.EditText

#End Region

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Each instance gets its own unique ID from GenerateFormUID; the event handler compares
    ''' against it, because the type-based filter also delivers events of other forms.
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' Stays empty unless SetOwner is called; when set, clicks on the owner form are cancelled and
    ''' focus returns here.
    ''' </summary>
    Private _OwnerUID As String = ""
    ''' <summary>
    ''' Passed unchanged to both generation services; an empty sequence only skips presetting the
    ''' observations text.
    ''' </summary>
    Private _Documenti As IEnumerable(Of DtoProspettoRateo)

    ''' <summary>
    ''' Created and disposed inside GeneraPrimeNota; MsgOpeInCorso holds the text it re-shows on
    ''' each tick.
    ''' </summary>
    Private WithEvents oTimerRWM As Timers.Timer
    Private MsgOpeInCorso As String = ""

    ''' <summary>
    ''' Form.Freeze(True) hides redraws during setup; the Catch unfreezes so a failure part-way does
    ''' not leave a frozen window, logs every error, and shows a message box for all errors except
    ''' COM error -10.
    ''' </summary>
    Public Sub New(ByVal dataChiusura As Date, ByVal documenti As IEnumerable(Of DtoProspettoRateo))
        _Documenti = documenti

        Try
            CreateForm()

            Form.Freeze(True)
            FormUniqueID = Form.UniqueID

            SetForm()
            SetData(dataChiusura)

            Form.Freeze(False)
            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            If Form IsNot Nothing Then Form.Freeze(False)
            If Not (TypeOf (ex) Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10) Then 'Riferimento che esiste già
                sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString}")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' My.Resources.RateiRiscontiGeneraPN is passed through EnableAdaptFontSizeInFormXmlData before
    ''' AddEx creates the form; AddEx leaves the form hidden until Show.
    ''' </summary>
    Private Sub CreateForm()
        Dim oCreationParams As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oCreationParams.FormType = FORM_TYPE
        oCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.RateiRiscontiGeneraPN)
        oCreationParams.UniqueID = GenerateFormUID()
        Form = sboApp.Forms.AddEx(oCreationParams)
    End Sub
    ''' <summary>
    ''' Does nothing when form creation failed in the constructor, so callers can call it without
    ''' checking.
    ''' </summary>
    Public Sub Show()
        If Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub
    Public Sub SetOwner(ownerUID As String)
        _OwnerUID = ownerUID
    End Sub

    ''' <summary>
    ''' The order matters: data sources are bound before the controls are fetched, and SetControls
    ''' must run before SetPickers, which uses the account fields.
    ''' </summary>
    Private Sub SetForm()
        SetUDSAndBind()
        SetControls()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        SetCflsConditions()
        Form.Settings.Enabled = False
    End Sub
    Private Sub SetPickers()
        txtContoRiscontoAttivo.ChooseFromListUID = UID_CflContoAttivo
        txtContoRiscontoAttivo.ChooseFromListAlias = "AcctCode"

        txtContoRiscontoPassivo.ChooseFromListUID = UID_CflContoPassivo
        txtContoRiscontoPassivo.ChooseFromListAlias = "AcctCode"
    End Sub
    Private Sub SetControls()
        txtDataPnChiusura = Form.Items.Item(UID_txtDataPnChiusura).Specific
        cboSeriePnChiusura = Form.Items.Item(UID_cboSeriePnChiusura).Specific
        chkGeneraPnApertura = Form.Items.Item(UID_chkGeneraPnApertura).Specific
        txtDataPnApertura = Form.Items.Item(UID_txtDataPnApertura).Specific
        cboSeriePnApertura = Form.Items.Item(UID_cboSeriePnApertura).Specific
        txtContoRiscontoAttivo = Form.Items.Item(UID_txtContoRiscontoAttivo).Specific
        txtContoRiscontoPassivo = Form.Items.Item(UID_txtContoRiscontoPassivo).Specific
        chkApplicaDicituraPN = Form.Items.Item(UID_chkApplicaDicituraPN).Specific
        txtOsservazioni = Form.Items.Item(UID_txtOsservazioni).Specific
    End Sub
    ''' <summary>
    ''' Each field is bound to a user data source, UDS_1 to UDS_9. Values are then read and written
    ''' through Form.DataSources, as CaricaComboSerie and SetUdsValue do. Checkboxes are stored as
    ''' one-character text, and series codes and account codes are capped at 10 and 15 characters.
    ''' </summary>
    Private Sub SetUDSAndBind()
        'Bind manuale
        AddUDSAndBind(Form, UID_txtDataPnChiusura, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_cboSeriePnChiusura, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Form, UID_chkGeneraPnApertura, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_txtDataPnApertura, "UDS_4", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_cboSeriePnApertura, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Form, UID_txtContoRiscontoAttivo, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_txtContoRiscontoPassivo, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_chkApplicaDicituraPN, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_txtOsservazioni, "UDS_9", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
    End Sub
    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub
    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub
    Private Sub SetCflsConditions()
        SetCflContoConditions(UID_CflContoAttivo)
        SetCflContoConditions(UID_CflContoPassivo)
    End Sub
    ''' <summary>
    ''' Adds to any conditions already on the list instead of replacing them, then writes the set
    ''' back; only accounts with Postable = "Y" can be picked.
    ''' </summary>
    Private Sub SetCflContoConditions(ByVal cflUID As String)
        Dim oCFL As SAPbouiCOM.ChooseFromList
        oCFL = Form.ChooseFromLists.Item(cflUID)
        Dim oCons As SAPbouiCOM.Conditions
        Dim oCon As SAPbouiCOM.Condition
        oCons = oCFL.GetConditions
        oCon = oCons.Add
        oCon.Alias = "Postable"
        oCon.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        oCon.CondVal = "Y"
        oCFL.SetConditions(oCons)
    End Sub
    ''' <summary>
    ''' Only the closing series combo is filled here. The opening combo stays empty until a date is
    ''' validated in its field.
    ''' </summary>
    Private Sub SetData(ByVal dataChiusura As Date)
        txtDataPnChiusura.String = DateToString(dataChiusura)
        CaricaComboSerie(cboSeriePnChiusura, dataChiusura)

        If _Documenti.Any Then
            SetUdsValue(Form, txtOsservazioni.Item.UniqueID, RingParams.RateiRisconti.PatternDicituraOsservazioni)
        End If
    End Sub
    ''' <summary>
    ''' Clears the combo and, only when a date is given, adds a blank entry followed by every
    ''' journal-entry series valid on that date. It selects the default series by writing its code
    ''' into the bound data source. With default 12 and valid series 10 and 12, the entries are "",
    ''' 10 and 12, and the value becomes "12". A default of -1 means there is none, and the value
    ''' becomes "". With no date, the combo is left with no entries at all.
    ''' </summary>
    Private Sub CaricaComboSerie(ByVal cboSerie As SAPbouiCOM.ComboBox, ByVal dataRiferimento As Nullable(Of Date))
        Dim serieDefault As Integer
        Dim serieValide As IList(Of SAPbobsCOM.Series)
        ClearCombo(cboSerie)
        If dataRiferimento.HasValue Then
            serieDefault = ServiziSeries.GetSerieDefault(SAPbobsCOM.BoObjectTypes.oJournalEntries)
            serieValide = ServiziSeries.GetSeriesValide(SAPbobsCOM.BoObjectTypes.oJournalEntries, dataRiferimento)
            cboSerie.ValidValues.Add("", "")
            For Each serie In serieValide
                cboSerie.ValidValues.Add(serie.Series, serie.Name)
                If serieDefault <> -1 AndAlso serie.Series = serieDefault Then
                    Form.DataSources.UserDataSources(cboSerie.DataBind.Alias).Value = serie.Series
                End If
            Next
            If cboSerie.Selected Is Nothing Then
                Form.DataSources.UserDataSources(cboSerie.DataBind.Alias).Value = ""
            End If

        End If

    End Sub

#Region "Eventi"

    ''' <summary>
    ''' The first check runs before the FormUID filter, so it catches events from the owner form and
    ''' makes this dialog act as modal.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If _OwnerUID <> "" AndAlso pVal.FormUID = _OwnerUID Then
            Form.Select()
            BubbleEvent = False
        End If
        If pVal.FormUID = FormUniqueID Then
            ' Only after-action events are handled, so control state such as Checked already
            ' reflects the user's action.
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_chkGeneraPnApertura
                                Manage_chkGeneraPnApertura_Click()
                            Case UID_cmdHelp
                                Manage_cmdHelp_Click()
                            Case UID_cmdOk
                                Manage_cmdOK_Click()
                        End Select

                    Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                        ' ItemChanged limits the series reload to real edits, so tabbing through a
                        ' date field keeps the current series choice.
                        If pVal.ItemChanged Then
                            Select Case pVal.ItemUID
                                Case UID_txtDataPnChiusura
                                    CaricaComboSerie(cboSeriePnChiusura, StringToNullableDate(txtDataPnChiusura.String))
                                Case UID_txtDataPnApertura
                                    CaricaComboSerie(cboSeriePnApertura, StringToNullableDate(txtDataPnApertura.String))
                            End Select

                        End If
                    ' Removing the filters and handlers on unload stops this instance from
                    ' receiving events after its form is gone.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()

                    Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                        SalvaUltimiValoriUsati()
                    Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                        Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent = pVal
                        ' Only row 0 of SelectedObjects is used, so a multi-selection keeps just
                        ' the first account. The value is written to the data source rather than
                        ' to the control.
                        If Not oCFLEvento.BeforeAction AndAlso oCFLEvento.SelectedObjects IsNot Nothing Then
                            Select Case oCFLEvento.ChooseFromListUID
                                Case UID_CflContoAttivo
                                    SetUdsValue(Form, UID_txtContoRiscontoAttivo, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                                Case UID_CflContoPassivo
                                    SetUdsValue(Form, UID_txtContoRiscontoPassivo, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                            End Select
                        End If
                End Select

            End If
        End If
    End Sub
    ''' <summary>
    ''' Unchecking does nothing, so a date left in the opening field stays there. ControllaDati then
    ''' rejects the form until the user clears it. When checked, the opening date becomes the day
    ''' after the closing date, for example 31/12 becomes 01/01 of the next year.
    ''' </summary>
    Private Sub Manage_chkGeneraPnApertura_Click()
        If chkGeneraPnApertura.Checked Then
            If Not String.IsNullOrWhiteSpace(txtDataPnChiusura.String) Then
                Dim dataChiusura As Date = StringToDate(txtDataPnChiusura.String)
                Dim dataApertura As Date = dataChiusura.AddDays(1)
                txtDataPnApertura.String = DateToString(dataApertura)
            End If
        End If
    End Sub
    Private Sub Manage_cmdHelp_Click()
    End Sub
    ''' <summary>
    ''' Closes the form and raises PrimeNotaGenerate only when generation finished without an
    ''' exception. On error the user sees the message and the form stays open with its input intact.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        Dim chiudiForm As Boolean
        If ControllaDati() Then
            If sboApp.MessageBox("Si conferma l'operazione?", 2, "Si", "No") = 1 Then

                Try

                    ' Freeze is undone in Finally, so an exception during generation cannot leave
                    ' the form frozen.
                    Form.Freeze(True)
                    StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                    GeneraPrimeNota()
                    StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

                    chiudiForm = True
                Catch ex As Exception
                    StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    ServiziLog.LogException(ex)
                    sboApp.MessageBox(ex.Message)
                Finally
                    Form.Freeze(False)
                End Try

                If chiudiForm Then
                    Close()
                    RaiseEvent PrimeNotaGenerate(Me)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks run in a fixed order, and the first failure shows its message, focuses the field and
    ''' returns False. The opening date and series must be filled when the checkbox is checked and
    ''' empty when it is not. Both accounts must be non-blank after trimming.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        ControllaDati = False
        If txtDataPnChiusura.String = "" Then
            StatusBarMsg("Indicare la data della prima nota di chiusura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataPnChiusura.Active = True
        ElseIf cboSeriePnChiusura.Selected Is Nothing OrElse cboSeriePnChiusura.Selected.Value = "" Then
            StatusBarMsg("Indicare la serie della prima nota di chiusura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboSeriePnChiusura.Active = True
        ElseIf chkGeneraPnApertura.Checked AndAlso txtDataPnApertura.String = "" Then
            StatusBarMsg("Indicare la data della prima nota di apertura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataPnApertura.Active = True
        ElseIf chkGeneraPnApertura.Checked AndAlso (cboSeriePnApertura.Selected Is Nothing OrElse cboSeriePnApertura.Selected.Value = "") Then
            StatusBarMsg("Indicare la serie della prima nota di apertura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboSeriePnApertura.Active = True
        ElseIf Not chkGeneraPnApertura.Checked AndAlso txtDataPnApertura.String <> "" Then
            StatusBarMsg("Non è stato spuntato 'Genera prima nota apertura'.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataPnApertura.Active = True
        ElseIf Not chkGeneraPnApertura.Checked AndAlso cboSeriePnApertura.Selected IsNot Nothing AndAlso cboSeriePnApertura.Selected.Value <> "" Then
            StatusBarMsg("Non è stato spuntato 'Genera prima nota apertura'.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboSeriePnApertura.Active = True
        ElseIf txtContoRiscontoAttivo.Value.Trim = "" Then
            StatusBarMsg("Indicare il conto di risconto attivo.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtContoRiscontoAttivo.Active = True
        ElseIf txtContoRiscontoPassivo.Value.Trim = "" Then
            StatusBarMsg("Indicare il conto di risconto passivo.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtContoRiscontoPassivo.Active = True
        Else
            ControllaDati = True
        End If

    End Function
    ''' <summary>
    ''' Reads all inputs before any service call. The CInt conversions rely on ControllaDati having
    ''' rejected an empty series selection. The opening date and series are read only when the
    ''' checkbox is set, which is the only case where ControllaDati required them.
    ''' </summary>
    Private Sub GeneraPrimeNota()
        Dim dataPnChiusura As Date = StringToDate(txtDataPnChiusura.String)
        Dim serieChiusura As Integer = CInt(cboSeriePnChiusura.Selected.Value)
        Dim codiceContoAttivo = txtContoRiscontoAttivo.Value
        Dim codiceContoPassivo = txtContoRiscontoPassivo.Value
        Dim osservazioni As String = txtOsservazioni.String
        Dim applicaDicituraOsservazioni As Boolean = chkApplicaDicituraPN.Checked
        Dim generaPnApertura As Boolean = chkGeneraPnApertura.Checked

        oTimerRWM = New Timers.Timer

        Using oTimerRWM

            ' The interval is 51000 ms; each tick runs oTimer_Elapsed to repeat the current
            ' progress message.
            oTimerRWM.Interval = 51000
            oTimerRWM.Enabled = True

            Try
                MsgOpeInCorso = "Generazione registrazioni di prima nota provvisorie di chiusura in corso..."
                MostraMsgOpeInCorso()
                ServiziRateiRisconti.GeneraPrimaNotaProvvisoriaChiusura(dataPnChiusura, serieChiusura, codiceContoAttivo, codiceContoPassivo,
                                                                   _Documenti, osservazioni, applicaDicituraOsservazioni)
                ' Stop followed by Start restarts the countdown, so the first tick for the opening
                ' phase comes a full interval after its message is shown.
                oTimerRWM.Stop()
                oTimerRWM.Start()

                If generaPnApertura Then
                    MsgOpeInCorso = "Generazione registrazioni di prima nota provvisorie di apertura in corso..."
                    MostraMsgOpeInCorso()
                    Dim dataPnApertura As Date = StringToDate(txtDataPnApertura.String)
                    Dim serieApertura As Integer = CInt(cboSeriePnApertura.Selected.Value)
                    ServiziRateiRisconti.GeneraPrimaNotaProvvisoriaApertura(dataPnApertura, serieApertura, codiceContoAttivo, codiceContoPassivo,
                                                       _Documenti, osservazioni, applicaDicituraOsservazioni)

                End If


            Finally
                ' Runs on both success and failure, so the timer is disabled before control
                ' returns to Manage_cmdOK_Click.
                StopDisposeTimer()
            End Try

        End Using


    End Sub
    Private Sub MostraMsgOpeInCorso()
        StatusBarMsg(MsgOpeInCorso, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
    End Sub
    Private Sub StopDisposeTimer()
        If oTimerRWM IsNot Nothing Then
            oTimerRWM.Enabled = False
            oTimerRWM.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' A System.Timers.Timer raises this event on a thread-pool thread. Exceptions are swallowed
    ''' here, so a failed status update cannot break the tick. The WM_TIMER messages are removed
    ''' before the progress text is shown again.
    ''' </summary>
    Private Sub oTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles oTimerRWM.Elapsed
        Try
            sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
            MostraMsgOpeInCorso()


        Catch ex As Exception

        End Try
    End Sub
#End Region
    Private Sub SalvaUltimiValoriUsati()
    End Sub
    ''' <summary>
    ''' Called by Manage_cmdOK_Click before it raises PrimeNotaGenerate, so listeners receive the
    ''' event after the form is closed.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub
#Region "Events"
    ''' <summary>
    ''' Raised only after generation succeeded and the form was closed; the sender is this dialog
    ''' instance.
    ''' </summary>
    Friend Event PrimeNotaGenerate(ByVal sender As frmRateiRiscontiGeneraPrimaNota)
#End Region
End Class
