' Builds and runs the parameters dialog: a header form with one folder tab per parameter area,
' under which a separate child form (a frmParametriSchedaBase subclass) edits that area. The
' constructor creates the form from an XML resource, loads the parameter set into _Params and sets
' the title picture, and Show then opens the fiscal-prints tab. Pressing a tab swaps the child,
' first pulling the outgoing child's edits back into _Params. Saving runs ControllaDati, persists
' the set, publishes it to the shared context and closes the dialog, while unloading closes the
' child and removes event filters without saving.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO

Partial Public Class frmParametri

    ''' <summary>
    ''' Form type used both in the creation params and in the load error message.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_PARAMETRIZZAZIONE

    ''' <summary>
    ''' Item UIDs as defined in the form XML resource; the event handler matches pressed items
    ''' against the folder UIDs, including tabs that have no control field here.
    ''' </summary>
    Private Const UID_lblTitolo As String = "lblTitolo"
    Private Const UID_imgTitle As String = "imgTitle"
    Private Const UID_fldArchiviazione As String = "fldArchivi"
    Private Const UID_fldInvioRiepilogoFatturato As String = "fldInRiFat"
    Private Const UID_fldServer As String = "fldServer"
    Private Const UID_fldControlli As String = "fldControl"
    Private Const UID_fldAutorizzazioniBP As String = "fldAutorBP"
    Private Const UID_fldOneriBancari As String = "fldOnBanca"
    Private Const UID_fldStampeFiscali As String = "fldStampFi"
    Private Const UID_fldServizi As String = "fldServizi"
    Private Const UID_fldRateiRisconti As String = "fldRatei"
    Private Const UID_fldPagamentiMassivi As String = "fldPagMass"

    Private imgTitle As SAPbouiCOM.PictureBox
    Private fldArchiviazione As SAPbouiCOM.Folder
    Private fldStampeFiscali As SAPbouiCOM.Folder
    Private fldServizi As SAPbouiCOM.Folder
    Private fldControlli As SAPbouiCOM.Folder
    Private fldRatei As SAPbouiCOM.Folder
    Private fldServer As SAPbouiCOM.Folder

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Cached at creation so item events can be matched to this instance by comparing UIDs.
    ''' </summary>
    Private FormUniqueID As String
    ''' <summary>
    ''' Parameter set handed to each new child on creation and refreshed from the outgoing child's
    ''' Params on tab switch and on save.
    ''' </summary>
    Private _Params As Parametri

    ''' <summary>
    ''' Declared WithEvents, so reassigning it in SetFormFiglia moves the FormClosedByUser and
    ''' SaveClicked handlers to the new child.
    ''' </summary>
    Private WithEvents _CurrChildForm As frmParametriSchedaBase

    Public Sub New()
        Try
            Dim formCreationParams As SAPbouiCOM.FormCreationParams
            formCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
            formCreationParams.FormType = FORM_TYPE
            ' The XML layout comes from the Parametri resource and passes through font-size
            ' adaptation before the form is added.
            formCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.Parametri)
            formCreationParams.UniqueID = AddOn.GenerateFormUID
            Form = AddOn.sboApp.Forms.AddEx(formCreationParams)
            ' Freeze suppresses redraws while controls are looked up and the title picture is set.
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID

            SetForm()
            SetData()

            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' Every exception is logged, but a COM exception whose ErrorCode is -10 gets no
            ' message box; any other exception is shown with its full text.
            If Not TypeOf ex Is Runtime.InteropServices.COMException OrElse DirectCast(ex, Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Centres horizontally but puts the top at one seventh of the free vertical space, placing the
    ''' form high on the desktop. Example: desktop 1600x900 and form 800x200 give Left (1600-800)\2
    ''' = 400 and Top (900-200)\7 = 100.
    ''' </summary>
    Private Sub Centra()
        Form.Left = (AddOn.sboApp.Desktop.Width - Form.Width) \ 2
        Form.Top = (AddOn.sboApp.Desktop.Height - Form.Height) \ 7
    End Sub

    Public Sub Show()
        ' Form stays Nothing if creation failed in the constructor, and then Show does nothing.
        If Form IsNot Nothing Then
            Centra()
            ' Marks the fiscal-prints tab as active so it agrees with the child form opened just
            ' below.
            Me.fldStampeFiscali.Select()
            Form.Visible = True

            ShowSchedaStampeFiscali()
        End If
    End Sub

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        ' Disables two menu entries for this form, identified by their menu ids.
        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)
    End Sub

    Private Sub SetControls()
        imgTitle = Form.Items.Item(UID_imgTitle).Specific
        fldArchiviazione = Form.Items.Item(UID_fldArchiviazione).Specific
        fldStampeFiscali = Form.Items.Item(UID_fldStampeFiscali).Specific
        fldServizi = Form.Items.Item(UID_fldServizi).Specific
        fldControlli = Form.Items.Item(UID_fldControlli).Specific
        fldRatei = Form.Items.Item(UID_fldRateiRisconti).Specific
        fldServer = Form.Items.Item(UID_fldServer).Specific

        ' The title label's colours are converted with RGB into a single integer: DarkBlue
        ' (0,0,139) gives 139*65536 = 9109504 and LightGray (211,211,211) gives 13882323.
        With Form.Items.Item(UID_lblTitolo)
            .FontSize = 11
            .TextStyle = SAPbouiCOM.BoTextStyle.ts_BOLD
            Dim titleBackColor As System.Drawing.Color = System.Drawing.Color.DarkBlue
            .BackColor = RGB(titleBackColor.R, titleBackColor.G, titleBackColor.B)
            Dim titleForeColor As System.Drawing.Color = System.Drawing.Color.LightGray
            .ForeColor = RGB(titleForeColor.R, titleForeColor.G, titleForeColor.B)
        End With
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetData()
        ' Loads the stored parameter set that every child is created from.
        _Params = DAL.ParametriDM.CaricaParametri()

        ' The PictureBox takes a file path, so the skin-specific image is written to a fixed temp
        ' file that is overwritten each time the form opens; unknown skins fall back to the same
        ' image as PurpleDust.
        Dim tmpFileName = IO.Path.Combine(IO.Path.GetTempPath, "ParametriTitle.jpg")
        Select Case AddOn.sboApp.SkinStyle
            Case SAPbouiCOM.BoSkinStyleEnum.sks_WhiteBlueGrid
                My.Resources.ParametriTitle.Save(tmpFileName)
            Case SAPbouiCOM.BoSkinStyleEnum.sks_Bulrush
                My.Resources.ParametriTitleSapSignature.Save(tmpFileName)
            Case SAPbouiCOM.BoSkinStyleEnum.sks_PurpleDust
                My.Resources.ParametriTitleGoldenThread.Save(tmpFileName)
            Case Else
                My.Resources.ParametriTitleGoldenThread.Save(tmpFileName)
        End Select
        imgTitle.Picture = tmpFileName
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only events for this form instance and only after-action events are handled, so nothing
        ' here cancels an event through BubbleEvent.
        If pVal.FormUID = FormUniqueID Then
            Try
                If pVal.BeforeAction = False Then
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                            ' Each tab press opens its child form; pressing the tab whose child is
                            ' already shown just brings that child forward.
                            Select Case pVal.ItemUID
                                Case UID_fldArchiviazione
                                    Me.ShowSchedaArchiviazione()

                                Case UID_fldInvioRiepilogoFatturato
                                    Me.ShowSchedaInvioRiepilogoFatturato()

                                Case UID_fldServer
                                    Me.ShowSchedaServerSmtp()

                                Case UID_fldControlli
                                    Me.ShowSchedaControlli()

                                Case UID_fldAutorizzazioniBP
                                    Me.ShowSchedaAutorizzazioniBP()

                                Case UID_fldOneriBancari
                                    Me.ShowSchedaOneriBancari()

                                Case UID_fldStampeFiscali
                                    Me.ShowSchedaStampeFiscali()

                                Case UID_fldServizi
                                    Me.ShowSchedaServizi()

                                Case UID_fldRateiRisconti
                                    Me.ShowSchedaRateiRisconti()

                                Case UID_fldPagamentiMassivi
                                    Me.ShowSchedaPagamentiMassivi()

                            End Select

                        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                            ' Unload closes the child without calling UpdateParams or saving, so
                            ' unsaved child edits are dropped; it then removes the event filters
                            ' set up in SetForm.
                            If _CurrChildForm IsNot Nothing Then
                                _CurrChildForm.Close()
                            End If
                            RemoveFilters()
                    End Select
                End If
            Catch ex As Exception
                ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every ShowScheda method follows this pattern. TypeOf on a Nothing child is False, so the
    ''' first call always creates a child. A child of another type is replaced through
    ''' SetFormFiglia, and one of the same type is only selected.
    ''' </summary>
    Private Sub ShowSchedaArchiviazione()
        If TypeOf _CurrChildForm IsNot frmParametriArchiviazione Then
            Dim f = New frmParametriArchiviazione(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaInvioRiepilogoFatturato()
        If TypeOf _CurrChildForm IsNot frmParametriInvioRiepilogoFatturato Then
            Dim f = New frmParametriInvioRiepilogoFatturato(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaServerSmtp()
        If TypeOf _CurrChildForm IsNot frmParametriServer Then
            Dim f = New frmParametriServer(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaControlli()
        If TypeOf _CurrChildForm IsNot frmParametriControlli Then
            Dim f = New frmParametriControlli(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaAutorizzazioniBP()
        If TypeOf _CurrChildForm IsNot frmParametriAutorizzazioniBP Then
            Dim f = New frmParametriAutorizzazioniBP(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub
    Private Sub ShowSchedaOneriBancari()
        If TypeOf _CurrChildForm IsNot frmParametriOneriBancari Then
            Dim f = New frmParametriOneriBancari(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaStampeFiscali()
        If TypeOf _CurrChildForm IsNot frmParametriStampeFiscali Then
            Dim f = New frmParametriStampeFiscali(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaServizi()
        If TypeOf _CurrChildForm IsNot frmParametriServizi Then
            Dim f = New frmParametriServizi(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaRateiRisconti()
        If TypeOf _CurrChildForm IsNot frmParametriRateiRisconti Then
            Dim f = New frmParametriRateiRisconti(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    Private Sub ShowSchedaPagamentiMassivi()
        If TypeOf _CurrChildForm IsNot frmParametriPagamentiMassivi Then
            Dim f = New frmParametriPagamentiMassivi(_Params)
            SetFormFiglia(f)
        Else
            _CurrChildForm.FormObject.Select()
        End If
    End Sub

    ''' <summary>
    ''' The new child is positioned and shown before the old one is closed, and the old child's
    ''' edits are copied into _Params before it closes so they survive the switch. Assigning the
    ''' field last rewires the WithEvents handlers to the new child.
    ''' </summary>
    Private Sub SetFormFiglia(f As frmParametriSchedaBase)
        PosizionaFiglia(f.FormObject)
        f.Show()

        If _CurrChildForm IsNot Nothing Then
            _CurrChildForm.UpdateParams()
            _Params = _CurrChildForm.Params
            _CurrChildForm.Close()
        End If

        _CurrChildForm = f
    End Sub

    ''' <summary>
    ''' Docks the child under the header with the same left and width, overlapping the header's
    ''' bottom edge by one pixel. Example: header Top 100 and Height 200 put the child at Top 299.
    ''' </summary>
    Private Sub PosizionaFiglia(f As SAPbouiCOM.Form)
        f.Left = Form.Left
        f.Top = Form.Top + Form.Height - 1
        f.Width = Form.Width
    End Sub

    ''' <summary>
    ''' When the user closes the child, the whole dialog closes, and the header's FORM_UNLOAD branch
    ''' then runs the cleanup.
    ''' </summary>
    Private Sub _CurrChildForm_FormClosedByUser() Handles _CurrChildForm.FormClosedByUser
        Me.Form.Close()
    End Sub

    Private Sub _CurrChildForm_SaveClicked() Handles _CurrChildForm.SaveClicked
        If _CurrChildForm IsNot Nothing Then
            Try
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                ' The child's controls are copied into its Params before validation. Only if
                ' ControllaDati passes is the set stored, saved through the DAL, pushed to the
                ' shared context and the dialog closed.
                _CurrChildForm.UpdateParams()
                If ControllaDati() Then
                    _Params = _CurrChildForm.Params
                    DAL.ParametriDM.Salva(_Params)
                    Servizi.Context.SetRingParams(_Params)
                    Form.Close()
                    AddOn.StatusBarMsg("Operazione terminata.", , SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If
            Catch ex As Exception
                ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks cross-field rules and stops at the first failure, selecting the tab that holds the
    ''' offending setting. It reports the failure either in the status bar or in a modal message
    ''' box, and returns True only when every check passes.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        Dim connErrorMessage As String = ""
        ' An enabled date range needs both ends set, with the start not after the end; equal dates
        ' pass.
        If _Params.Controlli.AbilitaRangeDateDocAcq Then
            If Not _Params.Controlli.DataAcqInizio.HasValue OrElse Not _Params.Controlli.DataAcqFine.HasValue Then
                AddOn.StatusBarMsg("Specificare l'intervallo di date per i documenti di acquisto.")
                Me.fldControlli.Select()
                Return False
            ElseIf _Params.Controlli.DataAcqInizio.Value > _Params.Controlli.DataAcqFine.Value Then
                AddOn.StatusBarMsg("Data inizio intervallo date per i documenti di acquisto non può essere successiva alla data di fine intervallo.")
                Me.fldControlli.Select()
                Return False
            End If
        End If

        If _Params.Controlli.AbilitaRangeDateDocVen Then
            If Not _Params.Controlli.DataVenInizio.HasValue OrElse Not _Params.Controlli.DataVenFine.HasValue Then
                AddOn.StatusBarMsg("Specificare l'intervallo di date per i documenti di vendita.")
                Me.fldControlli.Select()
                Return False
            ElseIf _Params.Controlli.DataVenInizio.Value > _Params.Controlli.DataVenFine.Value Then
                AddOn.StatusBarMsg("Data inizio intervallo date per i documenti di vendita non può essere successiva alla data di fine intervallo.")
                Me.fldControlli.Select()
                Return False
            End If
        End If

        ' A report path may be empty or whitespace, but a non-blank path must point to an existing
        ' file.
        If Not String.IsNullOrWhiteSpace(_Params.RegistriIVA.Report) AndAlso Not IO.File.Exists(_Params.RegistriIVA.Report) Then
            AddOn.sboApp.MessageBox("File report registri IVA non trovato.")
            Me.fldStampeFiscali.Select()
            Return False
        ElseIf _Params.Servizi.CreaPrimaNotaCompensazioneContiAcquisti AndAlso (_Params.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente = 0 Or _Params.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente = 0) Then
            AddOn.sboApp.MessageBox("Selezionare serie per creazione prima nota.")
            Me.fldServizi.Select()
            Return False
        ElseIf _Params.LiquidazioneIVA.SuddividiRiepilogoPerRegistro And _
                (Not _Params.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva Or Not _Params.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni) Then
            ' Splitting the summary by register is accepted only when both restricting options are
            ' also checked.
            AddOn.StatusBarMsg("'Suddividi riepilogo per registro IVA' può essere spuntato solo se sono spuntati anche 'Stampa solo codici IVA con registrazioni' e 'Solo serie definite nei registri IVA'.")
            Me.fldStampeFiscali.Select()
            Return False
        ElseIf Not String.IsNullOrWhiteSpace(_Params.GiornaleBollato.PercorsoCompletoFileReport) AndAlso Not IO.File.Exists(_Params.GiornaleBollato.PercorsoCompletoFileReport) Then
            AddOn.sboApp.MessageBox("File report giornale bollato non trovato.")
            Me.fldStampeFiscali.Select()
            Return False
        ElseIf Not String.IsNullOrWhiteSpace(_Params.MastriniContabili.PercorsoCompletoFileReport) AndAlso Not IO.File.Exists(_Params.MastriniContabili.PercorsoCompletoFileReport) Then
            AddOn.sboApp.MessageBox("File report mastrini contabili non trovato.")
            Me.fldStampeFiscali.Select()
            Return False
        ElseIf _Params.RateiRisconti.NumeroMassimoLineePrimaNota <> 0 AndAlso _
            _Params.RateiRisconti.NumeroMassimoLineePrimaNota Mod 2 <> 0 Then
            ' Zero is accepted; any other value must be even, so 6 passes and 5 fails.
            AddOn.StatusBarMsg("Ratei e risconti: il numero di linee massimo per le registrazioni provvisorie di prima nota deve essere pari.")
            Me.fldRatei.Select()
            Return False
        ElseIf Not ServiziParametri.ValidaParametriConnessioneDb(_Params.ConnessioneDb, connErrorMessage) Then
            AddOn.StatusBarMsg(connErrorMessage)
            Me.fldServer.Select()
            Return False
        Else
            Return True
        End If

    End Function
End Class
