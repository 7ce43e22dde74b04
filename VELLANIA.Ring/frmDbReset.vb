' Runs a five-step modal wizard that, once the user has accepted every condition and confirmed a
' preliminary step, calls ServiziDbReset.DoDbReset on the current company database. The current
' step is the form's PaneLevel. Avanti moves it up one and Indietro moves it down one, each
' checking or clearing the bound checkboxes first. SetForm attaches the event filters and handlers
' that route this form's item events to SBO_Application_ItemEvent. On unload that method removes
' them again and raises FormUnload. While the reset runs, DbResetRunning blocks closing, the
' buttons are disabled, step text arrives through InizioNuovaOperazione, and a 30-second timer
' removes SAP timer messages.
Imports System.Timers
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Localization
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.Servizi

Partial Friend Class frmDbReset

    ''' <summary>
    ''' Form type used both to create the form and as the key for adding and removing event filters.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_DB_RESET

    ''' <summary>
    ''' Values are the PaneLevel numbers of the form's panes. Avanti and Indietro step by exactly
    ''' one, so the values must stay consecutive from 1 to 5.
    ''' </summary>
    Private Enum Steps
        Benvenuti = 1
        Condizioni = 2
        OperazioniPreliminari = 3
        Pronto = 4
        OperazioneCompletata = 5
    End Enum

#Region "Constants UIDs"

    ''' <summary>
    ''' Item UIDs defined in the DbReset form XML. They are used to look up the controls and are
    ''' passed to AddUDSAndBind and SetUdsValue.
    ''' </summary>
    Private Const UID_chkCondDatiEliminati As String = "13"
    Private Const UID_chkCondOggettiEliminati As String = "16"
    Private Const UID_chkCondBackup As String = "14"
    Private Const UID_chkCondSollevo As String = "17"
    Private Const UID_chkCondDatiDiagnostici As String = "19"

    Private Const UID_chkOpPrEliminatoRichSP As String = "23"

    Private Const UID_btnInterrompere As String = "2"
    Private Const UID_btnIndietro As String = "9"
    Private Const UID_btnAvanti As String = "8"

#End Region

#Region "Private Properties"

    'Controls
    Private chkCondDatiEliminati As SAPbouiCOM.CheckBox
    Private chkCondOggettiEliminati As SAPbouiCOM.CheckBox
    Private chkCondBackup As SAPbouiCOM.CheckBox
    Private chkCondSollevo As SAPbouiCOM.CheckBox
    Private chkCondDatiDiagnostici As SAPbouiCOM.CheckBox

    Private chkOpPrEliminatoRichSP As SAPbouiCOM.CheckBox

    Private btnInterrompere As SAPbouiCOM.Button
    Private btnIndietro As SAPbouiCOM.Button
    Private btnAvanti As SAPbouiCOM.Button

    'Form's Properties
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' An empty string means no owner, and the owner check in SBO_Application_ItemEvent is skipped.
    ''' </summary>
    Private _OwnerUID As String = "" 'Form uid di chi ha creato la form

    ''' <summary>
    ''' True only while RunDbReset is between its start and its Finally block; a close request is
    ''' cancelled while it is set.
    ''' </summary>
    Private DbResetRunning As Boolean

    ''' <summary>
    ''' Declared WithEvents so that Handles oTimer.Elapsed is wired up each time RunDbReset assigns
    ''' a new timer.
    ''' </summary>
    Private WithEvents oTimer As System.Timers.Timer

#End Region

    ''' <summary>
    ''' Raised after filters and handlers are removed, so subscribers receive no further events from
    ''' this instance.
    ''' </summary>
    Friend Event FormUnload()

    Public Sub New()

        Try
            ' The form must exist before Freeze. FormUniqueID is captured before SetForm attaches
            ' the handlers, because SBO_Application_ItemEvent compares against it.
            CreateForm()
            Form.Freeze(True)

            FormUniqueID = Form.UniqueID
            SetForm()
            SetData()
            CaricaCombo()
            Form.Freeze(False)
            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                'Errore ignorato in quanto sembra sia generato anche in condizioni di normale funzionamento
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try

    End Sub

    Private Sub CreateForm()

        Dim creationPackage As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        creationPackage.FormType = FORM_TYPE
        ' Builds the form from the DbReset XML resource after passing it through the font-size
        ' adaptation helper.
        creationPackage.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.DbReset)
        creationPackage.UniqueID = GenerateFormUID()
        ' Modal, so the user stays in the wizard until it is closed.
        creationPackage.Modality = SAPbouiCOM.BoFormModality.fm_Modal

        Form = sboApp.Forms.AddEx(creationPackage)

    End Sub

    Public Sub Show()

        ' Form stays Nothing if CreateForm failed, because the constructor catches the exception
        ' without rethrowing.
        If Form IsNot Nothing Then
            UiUtils.CentraForm(Form)
            Form.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' After this call, item events on the owner form are cancelled and focus is sent back to this
    ''' form.
    ''' </summary>
    Public Sub SetOwner(ownerUID As String)

        _OwnerUID = ownerUID

    End Sub

    Private Sub SetForm()

        ' The wizard always starts on the first pane, whatever PaneLevel the XML sets.
        Form.PaneLevel = Steps.Benvenuti

        Form.Title &= String.Format(" (Company DB: {0})", Company.CompanyDB)

        ' Each checkbox is bound to its data source before SetControls reads the controls.
        SetUDSAndBind()
        SetControls()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        Form.Settings.Enabled = False

    End Sub

    Private Sub SetPickers()

    End Sub

    Private Sub SetControls()

        chkCondDatiEliminati = Form.Items.Item(UID_chkCondDatiEliminati).Specific
        chkCondOggettiEliminati = Form.Items.Item(UID_chkCondOggettiEliminati).Specific
        chkCondBackup = Form.Items.Item(UID_chkCondBackup).Specific
        chkCondSollevo = Form.Items.Item(UID_chkCondSollevo).Specific
        chkCondDatiDiagnostici = Form.Items.Item(UID_chkCondDatiDiagnostici).Specific

        chkOpPrEliminatoRichSP = Form.Items.Item(UID_chkOpPrEliminatoRichSP).Specific

        btnInterrompere = Form.Items.Item(UID_btnInterrompere).Specific
        btnIndietro = Form.Items.Item(UID_btnIndietro).Specific
        btnAvanti = Form.Items.Item(UID_btnAvanti).Specific

    End Sub

    Private Sub SetUDSAndBind()

        ' Each checkbox is backed by a one-character short-text data source, which Indietro resets
        ' to "N" to untick it.
        AddUDSAndBind(Form, UID_chkCondDatiEliminati, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkCondOggettiEliminati, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkCondBackup, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkCondSollevo, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddUDSAndBind(Form, UID_chkCondDatiDiagnostici, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

        AddUDSAndBind(Form, UID_chkOpPrEliminatoRichSP, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

    Private Sub SetEventFilters()
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetData()

    End Sub

    Private Sub CaricaCombo()

    End Sub

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If _OwnerUID <> "" Then
            If pVal.FormUID = _OwnerUID Then
                'Assicurarsi che questa form rimanga sempre in primo piano
                Me.Form.Select()
                BubbleEvent = False
            End If
        End If

        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction Then
                Select Case pVal.EventType

                    ' Cancelling the close while the reset runs keeps the form, and its status
                    ' updates, alive until DoDbReset returns.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                        If DbResetRunning = True Then
                            BubbleEvent = False
                        End If

                End Select
            Else
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_btnIndietro
                                Manage_cmdIndietro_Click()
                            Case UID_btnAvanti
                                Manage_cmdAvanti_Click()
                        End Select
                    ' Cleanup on unload stops any further events from reaching this instance.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()
                        RaiseEvent FormUnload()
                    Case Else

                End Select
            End If
        End If

    End Sub

#Region "Controls Handlers"

    Private Sub Manage_cmdIndietro_Click()

        ' Nothing happens on pane 1, because there is no earlier step.
        If Form.PaneLevel >= Steps.Condizioni Then
            Indietro()
        End If

    End Sub

    ''' <summary>
    ''' On the way back, the checkboxes of the pane being returned to are cleared, so they must be
    ''' ticked again. For example, going from Pronto (4) clears UDS_6, restores the Avanti caption
    ''' and lands on pane 3. On OperazioneCompletata (5) no case matches, so the pane stays put.
    ''' </summary>
    Private Sub Indietro()

        Dim OperazioneIndietroRegolare As Boolean

        Select Case Form.PaneLevel
            Case Steps.Condizioni
                btnIndietro.Item.Enabled = False
                OperazioneIndietroRegolare = True

            Case Steps.OperazioniPreliminari
                SetUdsValue(Form, UID_chkCondDatiEliminati, "N")
                SetUdsValue(Form, UID_chkCondOggettiEliminati, "N")
                SetUdsValue(Form, UID_chkCondBackup, "N")
                SetUdsValue(Form, UID_chkCondSollevo, "N")
                SetUdsValue(Form, UID_chkCondDatiDiagnostici, "N")

                OperazioneIndietroRegolare = True

            Case Steps.Pronto
                SetUdsValue(Form, UID_chkOpPrEliminatoRichSP, "N")
                btnAvanti.Caption = "Avanti"

                OperazioneIndietroRegolare = True

        End Select

        ' The flag stays False on panes 1 and 5, so PaneLevel never drops below 1 and never leaves
        ' the completed step.
        If OperazioneIndietroRegolare Then Form.PaneLevel -= 1

    End Sub


    Private Sub Manage_cmdAvanti_Click()

        Avanti()

    End Sub

    ''' <summary>
    ''' Each step sets the flag only when its check passes; otherwise it shows an error and the pane
    ''' does not change. For example, on Condizioni with four of five boxes ticked, the status bar
    ''' reports the error and PaneLevel stays 2.
    ''' </summary>
    Private Sub Avanti()

        Dim OperazioneAvantiRegolare As Boolean

        Select Case Form.PaneLevel

            Case Steps.Benvenuti
                btnIndietro.Item.Enabled = True
                OperazioneAvantiRegolare = True

            Case Steps.Condizioni
                If chkCondDatiEliminati.Checked AndAlso chkCondOggettiEliminati.Checked AndAlso
                chkCondBackup.Checked AndAlso chkCondSollevo.Checked AndAlso chkCondDatiDiagnostici.Checked Then

                    OperazioneAvantiRegolare = True
                Else
                    StatusBarMsg("E' necessario accettare tutte le condizioni.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                End If

            Case Steps.OperazioniPreliminari
                If chkOpPrEliminatoRichSP.Checked Then
                    ' The new caption tells the user that the next press on Pronto starts the
                    ' reset.
                    btnAvanti.Caption = "Avvia"
                    OperazioneAvantiRegolare = True
                Else
                    StatusBarMsg("E' necessario aver eliminato il richiamo alla BRABENEX_SP_Ring_TransactionNotification.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                End If

            Case Steps.Pronto
                ' MessageBox returns 1 for the first button, "Si"; "No" leaves the wizard on
                ' Pronto.
                If sboApp.MessageBox("Si conferma l'operazione?", 2, "Si", "No") = 1 Then
                    ' The pane advances to OperazioneCompletata only when RunDbReset returns True;
                    ' after a failure the user stays on Pronto and can retry.
                    If RunDbReset() Then
                        btnIndietro.Item.Enabled = False
                        btnAvanti.Caption = "Fine"
                        OperazioneAvantiRegolare = True
                    End If
                End If

            Case Steps.OperazioneCompletata
                ' Opens the log file with its associated program and then closes the form. The
                ' flag is not set, so PaneLevel is not incremented.
                Process.Start(ServiziDbReset.LogFile)
                Me.Close()

        End Select

        If OperazioneAvantiRegolare Then Form.PaneLevel += 1

    End Sub

    ''' <summary>
    ''' Runs the reset synchronously and returns True only when DoDbReset finishes without throwing.
    ''' Any exception is reported and turned into False. Finally always unsubscribes the handler,
    ''' clears the running flag, stops and disposes the timer and re-enables all three buttons,
    ''' whatever the outcome.
    ''' </summary>
    Private Function RunDbReset() As Boolean

        ' Subscribed before the reset starts, so every step it announces is shown on the form.
        AddHandler ServiziDbReset.InizioNuovaOperazione, AddressOf InizioNuovaOperazioneHandler

        DbResetRunning = True
        btnInterrompere.Item.Enabled = False
        btnIndietro.Item.Enabled = False
        btnAvanti.Item.Enabled = False

        ' A new timer is created for each run because the previous one is disposed in Finally.
        oTimer = New System.Timers.Timer
        oTimer.Interval = 30000

        Try

            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            oTimer.Enabled = True

            ServiziDbReset.DoDbReset()

            StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

            Return True
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.Message)
            Return False
        Finally
            RemoveHandler ServiziDbReset.InizioNuovaOperazione, AddressOf InizioNuovaOperazioneHandler

            DbResetRunning = False

            oTimer.Enabled = False
            oTimer.Dispose()

            btnInterrompere.Item.Enabled = True
            btnIndietro.Item.Enabled = True
            btnAvanti.Item.Enabled = True
        End Try

    End Function

    Private Sub InizioNuovaOperazioneHandler(operazione As String)

        ' Shows the name of the step that has started in static text item "29", and also in the
        ' status bar.
        DirectCast(Form.Items.Item("29").Specific, SAPbouiCOM.StaticText).Caption = operazione
        StatusBarMsg(operazione, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

    End Sub

    'Facendo trascorrere il timer ogni 30 secondi, leviamo la barra di avanzamento che compare in SAP
    Private Sub oTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles oTimer.Elapsed
        sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
    End Sub


#End Region

    Private Function ControllaDati() As Boolean


        Return True

    End Function

    Private Sub SalvaUltimiValoriUsati()

    End Sub

    Public Sub Close()

        Form.Close()

    End Sub

End Class
