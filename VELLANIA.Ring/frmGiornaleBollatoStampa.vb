' Prints the GiornaleBollato report from a SAP Business One form for a chosen year and monthly
' period, either provisionally ("P") or definitively ("D"). The constructor builds the form from
' an XML resource, binds its controls and fills the combos. Item events send the OK press to
' validation and then printing. Changes to any of the three combos refresh the reset checkbox. The
' filter button combo opens selection dialogs, and their OK events replace the series and account
' lists that Stampa passes to the report. In definitive mode, validation checks the print against
' the last saved progressive record, and a new progressive record with the final page, row and
' debit/credit totals is written after the preview.
Imports SAPbouiCOM

Imports CrystalDecisions.CrystalReports.Engine

Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.BO

Partial Public Class frmGiornaleBollatoStampa
   ''' <summary>
   ''' The same value is the form type and the key for registering and removing event filters, so
   ''' SetEventFilters and RemoveFilters must both use it.
   ''' </summary>
   Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_GIORNALE_BOLLATO_STAMPA

   Private Const UID_cboAnno = "cboAnno"
   Private Const UID_cboPeriodo = "cboPeriodo"
   Private Const UID_cboProvvisorioDefinitivo = "cboProvDef"
   Private Const UID_chkAzzeraProgressivi = "chkAzzeraP"
   Private Const UID_cmdOk = "cmdOk"

   ''' <summary>
   ''' Numeric UID of the filter button combo, as it appears in the form XML resource.
   ''' </summary>
   Private Const UID_bcoFiltri = "1000003"

   ''' <summary>
   ''' Both button combo handlers switch on these two values to decide which selection dialog to
   ''' open.
   ''' </summary>
   Private Const bcoFiltri_Serie_Value = "1"
   Private Const bcoFiltri_Conti_Value = "2"

   Private cboAnno As SAPbouiCOM.ComboBox
   Private cboPeriodo As SAPbouiCOM.ComboBox
   Private cboProvvisorioDefinitivo As SAPbouiCOM.ComboBox
   Private chkAzzeraProgressivi As SAPbouiCOM.CheckBox
   Private WithEvents bcoFiltri As ButtonCombo

   Private Form As SAPbouiCOM.Form
   Private FormUniqueID As String
   ''' <summary>
   ''' Set only by ControllaDati and read by Stampa and StampaGiornaleBollato, so validation must
   ''' run before printing.
   ''' </summary>
   Private Definitivo As Boolean

   ''' <summary>
   ''' Starts empty and is replaced as a whole by SceltaSerieOkPremutoHandler, not modified in
   ''' place. It is passed unchanged to GetReport.
   ''' </summary>
   Private ListaSerieFiltro As IList(Of Integer) = New List(Of Integer)
   ''' <summary>
   ''' Replaced by SceltaContiDaEscludereOkPremutoHandler with a de-duplicated copy. It goes to
   ''' GetReport as the account exclusion filter.
   ''' </summary>
   Private ListaContiDaEscludereFiltro As IList(Of String) = New List(Of String)

   ''' <summary>
   ''' Filled in Manage_cmdOK_Click just before Stampa, which passes it to
   ''' LongRunningOperationHelper.StartHandle.
   ''' </summary>
   Private MsgOperazioneInCorso As String = ""

   Public Sub New()
      Try
         CreateForm()

         Form.Freeze(True)

         ' Kept so the item event handler reacts only to events from this form instance.
         FormUniqueID = Form.UniqueID

         SetForm()

         Form.Freeze(False)

         StatusBarMsg("")


      Catch ex As Exception
         Common.Servizi.ServiziLog.LogException(ex)
         ' COM errors with code -10 are logged but no message box is shown; every other exception
         ' is logged and shown.
         If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
         End If
      End Try
   End Sub

   Private Sub CreateForm()
      Dim frmCrPar As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
      frmCrPar.FormType = FORM_TYPE
      ' The XML resource passes through the font-size adaptation helper before the form is
      ' created. A generated UniqueID keeps separate instances of this form type apart.
      frmCrPar.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.GiornaleBollatoStampa)
      frmCrPar.UniqueID = Common.AddOn.GenerateFormUID
      Form = sboApp.Forms.AddEx(frmCrPar)

   End Sub

   Public Sub Show()

      If Not Form Is Nothing Then
         CentraForm(Form)

         Form.Visible = True

         ' Gives the year combo the focus once the centred form becomes visible.
         cboAnno.Active = True
      End If

   End Sub

   Private Sub SetForm()

      ' Control references must be assigned first, because binding, loading the combos and the
      ' later steps all use them.
      SetControls()
      SetUDSAndBind()
      SetEventFilters()
      AddHandlers()

      Me.LoadCombo()
      Me.LoadButtonComboFiltri()

      Me.SetData()

      ' Turns off two menu entries by their IDs and the form settings dialog for this form.
      Me.Form.EnableMenu("1282", False)
      Me.Form.EnableMenu("1281", False)
      Me.Form.Settings.Enabled = False
   End Sub

   Private Sub SetControls()
      cboAnno = Form.Items.Item(UID_cboAnno).Specific
      cboPeriodo = Form.Items.Item(UID_cboPeriodo).Specific
      cboProvvisorioDefinitivo = Form.Items.Item(UID_cboProvvisorioDefinitivo).Specific
      chkAzzeraProgressivi = Form.Items.Item(UID_chkAzzeraProgressivi).Specific

      bcoFiltri = Form.Items.Item(UID_bcoFiltri).Specific

      ' Hidden at start because the default selection is provisional;
      ' VisualizzaChkAzzeraProgressivi shows it only for "D".
      Form.Items.Item(UID_chkAzzeraProgressivi).Visible = False

      bcoFiltri.ExpandType = BoExpandType.et_DescriptionOnly

   End Sub

   Private Sub SetUDSAndBind()

      ' Binds the checkbox to a one-character user data source, UDS_1, so the checkbox has storage
      ' for its value.
      Common.AddOn.AddUDSAndBind(Form, UID_chkAzzeraProgressivi, "UDS_1", BoDataType.dt_SHORT_TEXT, 1)


   End Sub

   Private Sub SetEventFilters()
      Common.AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
   End Sub
   Private Sub RemoveFilters()
      Common.AddOn.RemoveEventFilters(FORM_TYPE)
   End Sub

   Private Sub LoadCombo()

      Dim anni As IList(Of Integer) = ServiziStampeFiscali.GetAnniDichiarazione

      For Each anno In anni
         Me.cboAnno.ValidValues.Add(anno, anno)
      Next

      ' An empty year list leaves the combo without a selection, and ControllaDati then refuses to
      ' print.
      If anni.Count > 0 Then
         Me.cboAnno.Select(0, SAPbouiCOM.BoSearchKey.psk_Index)
      End If


      ' Only periods for the Mensile mode are loaded. None is preselected, so the user must choose
      ' one.
      Dim periodi As IEnumerable(Of PeriodoIva) = ServiziStampeFiscali.GetPeriodi(New EnumModalitaIVA() {EnumModalitaIVA.Mensile})

      For Each periodo In periodi
         Me.cboPeriodo.ValidValues.Add(periodo.CodPeriodo, periodo.DesPeriodo)
      Next

      Me.cboProvvisorioDefinitivo.ValidValues.Add("P", "Provvisorio")
      Me.cboProvvisorioDefinitivo.ValidValues.Add("D", "Definitivo")
      ' Provisional is the default, so a definitive print always needs an explicit choice.
      Me.cboProvvisorioDefinitivo.Select("P", BoSearchKey.psk_ByValue)

   End Sub

   Private Sub LoadButtonComboFiltri()

      With Me.bcoFiltri.ValidValues
         Call .Add(bcoFiltri_Serie_Value, "Range di numerazione")
         Call .Add(bcoFiltri_Conti_Value, "Conti da escludere")
      End With
   End Sub

   Private Sub VisualizzaChkAzzeraProgressivi()
      Dim visualizza As Boolean

      If Not Me.cboProvvisorioDefinitivo.Selected Is Nothing AndAlso Me.cboProvvisorioDefinitivo.Selected.Value = "D" Then
         visualizza = True
      Else
         visualizza = False
      End If

      Me.Form.Items.Item(UID_chkAzzeraProgressivi).Visible = visualizza

      ' The preset needs both year and period, so the checkbox keeps its old state until both are
      ' chosen. The user can still change it afterwards.
      If visualizza AndAlso Me.cboAnno.Selected IsNot Nothing AndAlso Me.cboPeriodo.Selected IsNot Nothing Then
         chkAzzeraProgressivi.Checked = ServiziStampeFiscali.PeriodoIsInizioEsercizio(Me.cboPeriodo.Selected.Value, CType(Me.cboAnno.Selected.Value, Integer))
      End If

   End Sub

   Private Sub SetData()

   End Sub

   Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
      ' Only after-action events for this instance are handled; before-action events and other
      ' forms fall through untouched.
      If pVal.FormUID = FormUniqueID AndAlso pVal.BeforeAction = False Then
         Select Case pVal.EventType
            Case BoEventTypes.et_ITEM_PRESSED
               Select Case pVal.ItemUID

                  Case UID_cmdOk
                     Manage_cmdOK_Click()

               End Select

            Case BoEventTypes.et_COMBO_SELECT
               Select Case pVal.ItemUID
                  Case UID_cboAnno
                     Me.VisualizzaChkAzzeraProgressivi()
                  Case UID_cboPeriodo
                     Me.VisualizzaChkAzzeraProgressivi()
                  Case UID_cboProvvisorioDefinitivo
                     Me.VisualizzaChkAzzeraProgressivi()
               End Select

            ' On unload the filters and handlers are released, so a closed form no longer receives
            ' events.
            Case BoEventTypes.et_FORM_UNLOAD
               RemoveFilters()
               RemoveHandlers()
         End Select
      End If

   End Sub

   ''' <summary>
   ''' Choosing an entry opens the matching dialog right away. With no selection nothing happens.
   ''' </summary>
   Private Sub bcoFiltri_ComboSelectAfter(ByVal sboObject As Object, ByVal pVal As SBOItemEventArg) Handles bcoFiltri.ComboSelectAfter
      If Not Me.bcoFiltri.Selected Is Nothing Then
         Select Case Me.bcoFiltri.Selected.Value
            Case bcoFiltri_Serie_Value
               Manage_cmdRangeNumerazione_Click()

            Case bcoFiltri_Conti_Value
               Manage_cmdContiDaEscludere_Click()
         End Select
      End If
   End Sub

   ''' <summary>
   ''' Pressing the button repeats the last chosen entry, so the same dialog can be reopened without
   ''' selecting it again.
   ''' </summary>
   Private Sub bcoFiltri_PressedAfter(ByVal sboObject As Object, ByVal pVal As SBOItemEventArg) Handles bcoFiltri.PressedAfter
      If Not Me.bcoFiltri.Selected Is Nothing Then
         Select Case Me.bcoFiltri.Selected.Value
            Case bcoFiltri_Serie_Value
               Manage_cmdRangeNumerazione_Click()

            Case bcoFiltri_Conti_Value
               Manage_cmdContiDaEscludere_Click()
         End Select
      End If
   End Sub

   Private Sub Manage_cmdOK_Click()
      Try

         ' ControllaDati also sets Definitivo, which Stampa depends on. When it fails, its own
         ' status message stays and nothing is printed.
         If Me.ControllaDati Then
            Me.Form.Freeze(True)

            MsgOperazioneInCorso = "Operazione in corso..."
            StatusBarMsg(MsgOperazioneInCorso, BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

            ' Stampa wraps any failure in an ApplicationException, shown below with its inner
            ' exception. The Finally unfreezes the form in every path.
            Me.Stampa()

            StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
         End If

      Catch ex As Exception
         StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         sboApp.MessageBox(ex.ToString)
         Common.Servizi.ServiziLog.LogException(ex)
      Finally
         Me.Form.Freeze(False)
      End Try

   End Sub

   Private Function ControllaDati() As Boolean

      If Me.cboAnno.Selected Is Nothing Then
         StatusBarMsg("Selezionare l'anno.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If
      If Me.cboPeriodo.Selected Is Nothing Then
         StatusBarMsg("Selezionare il periodo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If
      If Me.cboProvvisorioDefinitivo.Selected Is Nothing Then
         StatusBarMsg("Selezionare se provvisorio o definitivo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If

      ' Any value other than "D" counts as provisional.
      If Me.cboProvvisorioDefinitivo.Selected.Value = "D" Then
         Me.Definitivo = True
      Else
         Me.Definitivo = False
      End If

      Dim annoInStampa As Integer = CType(Me.cboAnno.Selected.Value, Integer)
      Dim dataInizialePeriodoInStampa As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(Me.cboPeriodo.Selected.Value, annoInStampa)

      If Me.Definitivo Then
         ' The last stored progressive record is checked only for definitive prints; provisional
         ' prints skip all sequence rules.
         Dim progressivo As GiornaleBollatoProgressivo = DAL.GiornaleBollatoProgressivoDM.GetLast
         If Not CheckProgressivo(progressivo, Me.cboPeriodo.Selected.Value, annoInStampa, dataInizialePeriodoInStampa, Me.chkAzzeraProgressivi.Checked) Then
            Return False
         End If
      End If

      Return True
   End Function

   Private Function CheckProgressivo(ByVal ultimoProg As GiornaleBollatoProgressivo, periodoInStampa As String,
                                     annoInStampa As Integer, daData As Date, azzeraProgressivi As Boolean) As Boolean
      ' Without a previous record, only the year is checked: years at or after
      ' StampeFiscali.AnnoInizio pass, and earlier years are rejected.
      If TypeOf ultimoProg Is GiornaleBollatoProgressivoSconosciuto Then
         If annoInStampa >= mdlMain.RingParams.StampeFiscali.AnnoInizio Then Return True

         StatusBarMsg("L'anno in stampa è antecedente all'anno dichiarato nei parametri di Ring.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If

      ' Rejects a period that is at or before the last definitively printed one, so a period
      ' cannot be printed definitively twice.
      If ServiziStampeFiscali.IsMinoreUguale(periodoInStampa, annoInStampa, ultimoProg.Periodo, ultimoProg.Anno) Then
         StatusBarMsg("Il periodo selezionato è già stato stampato in definitivo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If

      ' The gap check is skipped when the progressives are reset. Otherwise the printed period
      ' must directly follow the last stored one.
      If Not azzeraProgressivi AndAlso Not ServiziStampeFiscali.IsPeriodiSequenziali(ultimoProg.Periodo, ultimoProg.Anno, periodoInStampa, annoInStampa) Then
         StatusBarMsg("Non sono stati stampati i periodi precedenti.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         Return False
      End If

      Return True

   End Function


   Private Sub Manage_cmdRangeNumerazione_Click()
      Try
         StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

         ' The dialog is built with the current series list, and its OK event replaces that list.
         Dim frmSceltaSerieNumerazione As New frmSceltaSerieNumerazione(Me.ListaSerieFiltro)
         AddHandler frmSceltaSerieNumerazione.OkPremuto, AddressOf SceltaSerieOkPremutoHandler

         frmSceltaSerieNumerazione.Show()
      Catch ex As Exception
         StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         sboApp.MessageBox(ex.ToString())
         Common.Servizi.ServiziLog.LogException(ex)
      End Try
   End Sub

   Private Sub SceltaSerieOkPremutoHandler(ByVal serieSelezionate As IList(Of Integer), ByVal sender As frmSceltaSerieNumerazione)
      ' The handler detaches itself, so one dialog instance updates the list at most once.
      RemoveHandler sender.OkPremuto, AddressOf SceltaSerieOkPremutoHandler

      Me.ListaSerieFiltro = serieSelezionate
   End Sub

   Private Sub Manage_cmdContiDaEscludere_Click()
      Try
         StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

         Dim frm As New frmSceltaContiDaEscludere(Me.ListaContiDaEscludereFiltro)
         ' Unlike the series dialog, the accounts dialog gets this form as its owner.
         frm.SetOwner(Me.FormUniqueID)
         AddHandler frm.OkPremuto, AddressOf SceltaContiDaEscludereOkPremutoHandler

         frm.Show()
      Catch ex As Exception
         StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
         sboApp.MessageBox(ex.ToString())
         Common.Servizi.ServiziLog.LogException(ex)
      End Try
   End Sub

   Private Sub SceltaContiDaEscludereOkPremutoHandler(ByVal contiSelezionati As IList(Of String), ByVal sender As frmSceltaContiDaEscludere)
      RemoveHandler sender.OkPremuto, AddressOf SceltaContiDaEscludereOkPremutoHandler

      ' Duplicates are dropped, so {"A","A","B"} is stored as {"A","B"}.
      Me.ListaContiDaEscludereFiltro = contiSelezionati.Distinct.ToList
   End Sub

   Private Sub Stampa()
      ' Selections are read without null checks because ControllaDati has already required all
      ' three.
      Dim periodo As String = Me.cboPeriodo.Selected.Value
      Dim comboBoxDescrizionePeriodo As String = Me.cboPeriodo.Selected.Description
      Dim anno As Integer = CType(Me.cboAnno.Selected.Value, Integer)

      Dim adminInfo As SAPbobsCOM.AdminInfo = Company.GetCompanyService.GetAdminInfo()
      ' The same period code and year give both ends of the printed date range.
      Dim daData As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno)
      Dim aData As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo, anno)

      ' The progress handlers are attached before the report is built so its loading events reach
      ' them. Both handlers and the long-running handle are released in Finally, even on failure.
      Call LongRunningOperationHelper.StartHandle(MsgOperazioneInCorso)
      AddHandler ServiziGiornaleBollato.RigaCaricata, AddressOf RigaCaricataHandler
      AddHandler ServiziGiornaleBollato.SerializzazioneRecordsetCompletata, AddressOf SerializzazioneRecordsetCompletataHandler
      Try
         Dim rigaIniziale, paginaIniziale As Integer
         Dim saldoAvereIniziale, saldoDareIniziale As Decimal
         ' Fills the ByRef starting page, row and debit/credit balances that the report and the
         ' progressive record both use.
         ServiziGiornaleBollato.GetDatiInizialiStampa(Definitivo, daData, Me.chkAzzeraProgressivi.Checked, paginaIniziale, rigaIniziale,
                                                      saldoDareIniziale, saldoAvereIniziale)

         Dim rpt As ReportDocument = ServiziGiornaleBollato.GetReport(adminInfo, daData, aData, Definitivo, comboBoxDescrizionePeriodo,
                                                                      paginaIniziale, rigaIniziale, saldoDareIniziale, saldoAvereIniziale,
                                                                      Me.ListaSerieFiltro, Me.ListaContiDaEscludereFiltro)

         Me.StampaGiornaleBollato(rpt, periodo, anno, paginaIniziale, rigaIniziale, saldoDareIniziale, saldoAvereIniziale, "Stampa giornale bollato")
      Catch ex As Exception
         Throw New ApplicationException("Errore durante la stampa.", ex)
      Finally
         Call LongRunningOperationHelper.StopHandle()
         RemoveHandler ServiziGiornaleBollato.RigaCaricata, AddressOf RigaCaricataHandler
         RemoveHandler ServiziGiornaleBollato.SerializzazioneRecordsetCompletata, AddressOf SerializzazioneRecordsetCompletataHandler
      End Try
   End Sub

   Private Sub StampaGiornaleBollato(ByVal rpt As ReportDocument, ByVal periodo As String, ByVal anno As Integer, ByVal paginaIniziale As Integer, ByVal rigaIniziale As Integer,
                                     ByVal saldoDareIniziale As Decimal, ByVal saldoAvereIniziale As Decimal, ByVal titolo As String)

      ' The preview must run first, because the final page count is read from the preview service
      ' afterwards.
      UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo, mdlMain.RingParams.StampeFiscali.AnteprimaDiStampaInPDF)

      If Me.Definitivo Then
         ' The last row number carries on from the starting row: with rigaIniziale 51 and 100
         ' report rows, rigaFinale is 150.
         Dim rigaFinale As Integer = rpt.Rows.Count + rigaIniziale - 1
         ' The debit total carries forward the opening debit balance and adds every non-null
         ' GiornaleBollato.Debit of this print. Null amounts are skipped because CDec cannot convert
         ' DBNull.
         Dim debitTot As Decimal = saldoDareIniziale + (From row In CType(rpt.Rows.DataView, IEnumerable).Cast(Of Object)() Where Not IsDBNull(CType(row, DataRowView)("GiornaleBollato.Debit")) Select CDec(CType(row, DataRowView)("GiornaleBollato.Debit"))).Sum
         ' The credit total is built the same way from the opening credit balance and
         ' GiornaleBollato.Credit.
         Dim creditTot As Decimal = saldoAvereIniziale + (From row In CType(rpt.Rows.DataView, IEnumerable).Cast(Of Object)() Where Not IsDBNull(CType(row, DataRowView)("GiornaleBollato.Credit")) Select CDec(CType(row, DataRowView)("GiornaleBollato.Credit"))).Sum

         Dim paginaFinale As Integer = UI.ServiziAnteprimaStampa.TotalPages

         ' Stores the period, year, page and row ranges and the running totals as the new
         ' progressive record, only for definitive prints.
         ServiziGiornaleBollato.CreaProgressivoDefinitivo(periodo, anno, paginaIniziale, paginaFinale, rigaIniziale, rigaFinale, debitTot, creditTot)
      End If
   End Sub

   Public Sub Close()
      Form.Close()
   End Sub

   Private Shared Sub RigaCaricataHandler(ByVal righeCaricate As Long, ByVal righeTotali As Long)
      ' Updates the status bar only on multiples of 1000 rows (1000, 2000, …). It also removes
      ' pending timer window messages.
      If righeCaricate Mod 1000 = 0 Then
         Call StatusBarMsg(String.Format("Operazione in corso ({0}/{1})...", righeCaricate, righeTotali), BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
         sboApp.RemoveWindowsMessage(BoWindowsMessageType.bo_WM_TIMER, True)
      End If
   End Sub

   ''' <summary>
   ''' Ends the long-running handle as soon as serialization completes, before the Finally in Stampa
   ''' calls StopHandle again.
   ''' </summary>
   Private Shared Sub SerializzazioneRecordsetCompletataHandler()
      Call LongRunningOperationHelper.StopHandle()
   End Sub

End Class
