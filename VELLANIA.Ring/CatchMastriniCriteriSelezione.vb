' Binds the controls of an already-open SAP Business One selection form by item UID and adds a
' right-click menu entry that builds a provisional ledger report from the form's current filter
' values. The constructor looks up the form and freezes it while SetControls, SetUDSAndBind and
' SetEventFilters run in that order. A right-click on the form background adds the entry, and any
' other right-click event removes it. Choosing the entry while this form is active reads every
' filter through GetFiltriOpzioni and passes them to
' ServiziMastriniContabili.GetMastriniProvvisori. frmMastriniProvvisori opens only when that call
' returns rows.
Imports VELLANIA.Common

Partial Public Class CatchMastriniCriteriSelezione

#Region " Variabili Form "
	''' <summary>
	''' Item UIDs of the form's controls. Each one must exist on the form, otherwise the lookup in
	''' SetControls throws and the constructor's handler reports a load error.
	''' </summary>
	Private Const UID_chkBP As String = "3"
	Private Const UID_txtCodiceBpDa As String = "6"
	Private Const UID_txtCodiceBpA As String = "7"
	Private Const UID_cboGruppoClienti As String = "8"
	Private Const UID_cboGruppoFornitori As String = "58"
	Private Const UID_chkConti As String = "15"
	Private Const UID_cboLivello As String = "19"
	Private Const UID_mtxConti As String = "17"
	Private Const UID_chkDataRegistrazione As String = "60"
	Private Const UID_txtDataRegistrazioneDa As String = "32"
	Private Const UID_txtDataRegistrazioneA As String = "33"
	Private Const UID_chkDataScadenza As String = "61"
	Private Const UID_txtDataScadenzaDa As String = "34"
	Private Const UID_txtDataScadenzaA As String = "35"
	Private Const UID_chkDataDocumento As String = "82"
	Private Const UID_txtDataDocumentoDa As String = "78"
	Private Const UID_txtDataDocumentoA As String = "79"
	Private Const UID_chkSaldoApertura As String = "68"
	Private Const UID_optSaldoInizioAttivita As String = "480000165"
	Private Const UID_optSaldoInizioEsercizio As String = "480000166"

	'Colonne Matrice
	Private Const UID_ColContoSel As Integer = 1
	Private Const UID_ColCodiceConto As Integer = 3
	Private Const UID_ColLivello As Integer = 4

	''' <summary>
	''' Typed control references filled by SetControls. Every later handler assumes the constructor
	''' completed.
	''' </summary>
	Private chkBP As SAPbouiCOM.CheckBox
	Private txtCodiceBpDa As SAPbouiCOM.EditText
	Private txtCodiceBpA As SAPbouiCOM.EditText
	Private cboGruppoClienti As SAPbouiCOM.ComboBox
	Private cboGruppoFornitori As SAPbouiCOM.ComboBox
	Private chkConti As SAPbouiCOM.CheckBox
	Private cboLivello As SAPbouiCOM.ComboBox
	Private mtxConti As SAPbouiCOM.Matrix
	Private chkDataRegistrazione As SAPbouiCOM.CheckBox
	Private txtDataRegistrazioneDa As SAPbouiCOM.EditText
	Private txtDataRegistrazioneA As SAPbouiCOM.EditText
	Private chkDataScadenza As SAPbouiCOM.CheckBox
	Private txtDataScadenzaDa As SAPbouiCOM.EditText
	Private txtDataScadenzaA As SAPbouiCOM.EditText
	Private chkDataDocumento As SAPbouiCOM.CheckBox
	Private txtDataDocumentoDa As SAPbouiCOM.EditText
	Private txtDataDocumentoA As SAPbouiCOM.EditText

	Private chkSaldoApertura As SAPbouiCOM.CheckBox
	Private optSaldoInizioAttivita As SAPbouiCOM.OptionBtn
	Private optSaldoInizioEsercizio As SAPbouiCOM.OptionBtn

	Private Form As SAPbouiCOM.Form
	''' <summary>
	''' Compared with each event's FormUID, so events raised for other forms are ignored.
	''' </summary>
	Private FormUniqueID As String

#End Region


	''' <summary>
	''' Exceptions are logged and shown in a message box, not rethrown. If a lookup fails, the
	''' instance still exists with some control fields left as Nothing.
	''' </summary>
	Public Sub New(ByVal formUID As String)
		Try
			FormUniqueID = formUID
			Form = AddOn.sboApp.Forms.Item(FormUniqueID)

			' Freezing stops redraws while controls are bound. The Finally unfreezes the form even
			' when SetForm throws, so it never stays frozen.
			Form.Freeze(True)
			Try
				SetForm()
			Finally
				Form.Freeze(False)
			End Try

		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
		End Try
	End Sub

	Private Sub SetForm()
		SetControls()
		SetUDSAndBind()
		SetEventFilters()
	End Sub

	Private Sub SetControls()
		chkBP = Form.Items.Item(UID_chkBP).Specific
		txtCodiceBpDa = Form.Items.Item(UID_txtCodiceBpDa).Specific
		txtCodiceBpA = Form.Items.Item(UID_txtCodiceBpA).Specific
		cboGruppoClienti = Form.Items.Item(UID_cboGruppoClienti).Specific
		cboGruppoFornitori = Form.Items.Item(UID_cboGruppoFornitori).Specific
		chkConti = Form.Items.Item(UID_chkConti).Specific
		cboLivello = Form.Items.Item(UID_cboLivello).Specific
		mtxConti = Form.Items.Item(UID_mtxConti).Specific
		chkDataRegistrazione = Form.Items.Item(UID_chkDataRegistrazione).Specific
		txtDataRegistrazioneDa = Form.Items.Item(UID_txtDataRegistrazioneDa).Specific
		txtDataRegistrazioneA = Form.Items.Item(UID_txtDataRegistrazioneA).Specific
		chkDataScadenza = Form.Items.Item(UID_chkDataScadenza).Specific
		txtDataScadenzaDa = Form.Items.Item(UID_txtDataScadenzaDa).Specific
		txtDataScadenzaA = Form.Items.Item(UID_txtDataScadenzaA).Specific
		chkDataDocumento = Form.Items.Item(UID_chkDataDocumento).Specific
		txtDataDocumentoDa = Form.Items.Item(UID_txtDataDocumentoDa).Specific
		txtDataDocumentoA = Form.Items.Item(UID_txtDataDocumentoA).Specific

		chkSaldoApertura = Form.Items.Item(UID_chkSaldoApertura).Specific
		optSaldoInizioAttivita = Form.Items.Item(UID_optSaldoInizioAttivita).Specific
		optSaldoInizioEsercizio = Form.Items.Item(UID_optSaldoInizioEsercizio).Specific
	End Sub

	Private Sub SetUDSAndBind()

	End Sub

#Region " Events "
	Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
		' Item events for all forms arrive here, so only this form's events go further.
		If pVal.FormUID <> FormUniqueID Then Return

		Select Case pVal.EventType
			Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
				' Runs only on the after-action of unload, once the form is actually gone, so the
				' filters are not removed if the close is cancelled.
				If Not pVal.BeforeAction Then
					RemoveFilters()
				End If

		End Select
	End Sub

	Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

	End Sub

#End Region

#Region " MENU CONTESTUALE "
	Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
		If eventInfo.FormUID <> FormUniqueID Then Return

		Try
			' An empty ItemUID means the click landed on the form itself rather than on an item.
			' Adding the entry before the action lets it appear in the menu that is about to open.
			' Every other case, including the after-action, removes it so the entry does not
			' linger.
			If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = "" Then
				CreaMenuContestuale()
			Else
				RimuoviMenuContestuale()
			End If
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox(ex.ToString)
		End Try
	End Sub
	''' <summary>
	''' Creazione Menu Contestuale
	''' </summary>
	Private Sub CreaMenuContestuale()
		' Inserted at position 1 under the menu whose UID is 1280.
		AddOn.sboApp.Menus.Item("1280").SubMenus.Add(UID_MY_MENU_MASTRINI_PROVVISORI, "Mastrini con registrazioni provvisorie", SAPbouiCOM.BoMenuType.mt_STRING, 1)
	End Sub

	Private Sub RimuoviMenuContestuale()
		AddOn.EliminaMenu(UID_MY_MENU_MASTRINI_PROVVISORI)
	End Sub

	Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
		Try
			' The menu event carries no form UID, so Form.Selected limits handling to the moment
			' this form is the active one. Acting only after the action avoids running the report
			' twice.
			If Form.Selected AndAlso Not pVal.BeforeAction Then
				Select Case pVal.MenuUID
					Case UID_MY_MENU_MASTRINI_PROVVISORI
						AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
						MastriniRegistrazioniProvvisorie()

				End Select
			End If

		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
			AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
		End Try
	End Sub

	Private Sub MastriniRegistrazioniProvvisorie()
		' Filters are read from the controls at click time, so the report reflects whatever the
		' user has currently entered.
		Dim mastriniProvvisori = ServiziMastriniContabili.GetMastriniProvvisori(GetFiltriOpzioni())

		' With an empty result only a warning is shown and no form is opened.
		If mastriniProvvisori.Count = 0 Then
			AddOn.StatusBarMsg("Nessun dato da visualizzare.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
			Return
		End If

		Dim frm As New frmMastriniProvvisori(mastriniProvvisori)
		frm.Show()
		AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
	End Sub

	''' <summary>
	''' Copies each control into the options object. Properties whose input is blank or "0" keep the
	''' object's default values.
	''' </summary>
	Private Function GetFiltriOpzioni() As BO.FiltriOpzioniMastriniProvvisori
		Dim opzioni As New BO.FiltriOpzioniMastriniProvvisori
		opzioni.AnalizzaBP = chkBP.Checked
		opzioni.DaCodiceBP = txtCodiceBpDa.Value
		opzioni.ACodiceBP = txtCodiceBpA.Value
		' A combo value of "0", after trimming padding, means no group is chosen, and the group
		' property is left unset. Any other value must be numeric or CInt throws, and MenuEvent
		' catches the error.
		If cboGruppoClienti.Value.Trim <> "0" Then
			opzioni.GruppoClienti = CInt(cboGruppoClienti.Value)
		End If
		If cboGruppoFornitori.Value.Trim <> "0" Then
			opzioni.GruppoFornitori = CInt(cboGruppoFornitori.Value)
		End If
		opzioni.AnalizzaConti = chkConti.Checked
		' The account matrix is scanned only when the accounts checkbox is ticked.
		If opzioni.AnalizzaConti Then
			Dim maConti = Common.Servizi.ServiziMatrix.GetNetMatrix(mtxConti)
			For i = 0 To maConti.Rows.Length - 1
				' The selection cell is compared in upper case, so "x" also counts. For example, a
				' ticked row at level 3 adds its account code, while a ticked row at level 1 is
				' skipped.
				If maConti.Rows(i).Columns(UID_ColContoSel).Value.ToUpper = "X" Then
					If CInt(maConti.Rows(i).Columns(UID_ColLivello).Value) > 1 Then
						opzioni.Conti.Add(maConti.Rows(i).Columns(UID_ColCodiceConto).Value)
					End If
				End If
			Next
		End If
		' Each flag and its dates are set independently, so dates entered with the checkbox off
		' are still passed on. Blank fields skip StringToDate and keep the default dates.
		opzioni.FiltroDataRegistrazione = chkDataRegistrazione.Checked
		If txtDataRegistrazioneDa.String <> "" Then opzioni.DataRegistrazioneDa = AddOn.StringToDate(txtDataRegistrazioneDa.String)
		If txtDataRegistrazioneA.String <> "" Then opzioni.DataRegistrazioneA = AddOn.StringToDate(txtDataRegistrazioneA.String)
		opzioni.FiltroDataScadenza = chkDataScadenza.Checked
		If txtDataScadenzaDa.String <> "" Then opzioni.DataScadenzaDa = AddOn.StringToDate(txtDataScadenzaDa.String)
		If txtDataScadenzaA.String <> "" Then opzioni.DataScadenzaA = AddOn.StringToDate(txtDataScadenzaA.String)
		opzioni.FiltroDataDocumento = chkDataDocumento.Checked
		If txtDataDocumentoDa.String <> "" Then opzioni.DataDocumentoDa = AddOn.StringToDate(txtDataDocumentoDa.String)
		If txtDataDocumentoA.String <> "" Then opzioni.DataDocumentoA = AddOn.StringToDate(txtDataDocumentoA.String)
		opzioni.MostraSaldoDiApertura = chkSaldoApertura.Checked
		' If neither option button is selected, TipoCalcoloSaldoApertura keeps its default value.
		If optSaldoInizioAttivita.Selected Then opzioni.TipoCalcoloSaldoApertura = BO.FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.InizioAttivita
		If optSaldoInizioEsercizio.Selected Then opzioni.TipoCalcoloSaldoApertura = BO.FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.InizioEsercizio

		Return opzioni
	End Function

#End Region


End Class
