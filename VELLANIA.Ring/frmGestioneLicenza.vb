' Lets the user assign the add-on's per-user licences. One grid lists users without a licence and
' the other lists users holding one. The available count is the licensed-user total minus the
' assigned rows. Setup reads the key and total from the install record, fills both grids and
' computes the count. Adding or removing a user moves one row between the grids and recomputes the
' count, and OK saves the assigned list. When the form is opened with the stop flag, closing it
' runs the supplied stop action.
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO

Partial Friend Class frmGestioneLicenza
	Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_GESTIONE_LICENZA

	Private UID_txtChiaveLicenza As String = "txtChiave"
	Private UID_txtNumeroUtenti As String = "txtUtenti"
	Private UID_txtLicenzeDisponibili As String = "txtDisponi"
	Private UID_grdUtenti As String = "grdUtenti"
	Private UID_grdUtentiAssegnati As String = "grdAssegna"

	Private UID_cmdAggiungi As String = "cmdAggiung"
	Private UID_cmdRimuovi As String = "cmdRimuovi"

	Private UID_ColCodiceUtente As String = "CodUte"

	Private UID_ColRowsHeader As String = "RowsHeader"

	Private UID_cmdOk As String = "cmdOk"
	Private UID_cmdInterrompere As String = "cmdInterom"

	Private txtChiaveLicenza As SAPbouiCOM.EditText
	Private txtNumeroUtenti As SAPbouiCOM.EditText
	Private txtLicenzeDisponibili As SAPbouiCOM.EditText
	Private grdUtenti As SAPbouiCOM.Grid
	Private grdUtentiAssegnati As SAPbouiCOM.Grid

	Private Form As SAPbouiCOM.Form
	Private FormUniqueID As String
	Private _StopAddonOnClose As Boolean
	Private _StopSub As Action

	Public Sub New()
		' Plain management mode: the add-on keeps running after the form closes, so no stop action
		' is passed.
		Me.New(False, Nothing)
	End Sub
	Public Sub New(stopAddonOnClose As Boolean, stopSub As Action)
		_StopAddonOnClose = stopAddonOnClose
		_StopSub = stopSub

		Try
			CreateForm()

			Form.Freeze(True)

			FormUniqueID = Form.UniqueID

			SetForm()

			Form.Freeze(False)

			AddOn.StatusBarMsg()
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			' A COMException whose ErrorCode is -10 is only logged. Any other failure is also
			' shown in a message box.
			If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
				AddOn.sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString}")
			End If
		End Try
	End Sub
	Private Sub CreateForm()
		Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
		oFormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
		oFormCreationParams.FormType = FORM_TYPE
		oFormCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.GestioneLicenza)
		oFormCreationParams.UniqueID = AddOn.GenerateFormUID
		Form = AddOn.sboApp.Forms.AddEx(oFormCreationParams)
	End Sub
	Public Sub Show()
		If Form IsNot Nothing Then
			UI.UiUtils.CentraForm(Form)
			Form.Visible = True
		End If
	End Sub

#Region "Form management"
	Private Sub SetForm()
		SetControls()
		SetUDSAndBind()
		SetEventFilters()
		AddHandlers()
		' SetData writes into the bound data sources and grids, so it must run after controls and
		' bindings are set up.
		SetData()

		Form.EnableMenu("1282", False)
		Form.EnableMenu("1281", False)
		Form.Settings.Enabled = False
	End Sub
	Private Sub SetControls()
		txtChiaveLicenza = Form.Items.Item(UID_txtChiaveLicenza).Specific
		txtNumeroUtenti = Form.Items.Item(UID_txtNumeroUtenti).Specific
		txtLicenzeDisponibili = Form.Items.Item(UID_txtLicenzeDisponibili).Specific
		grdUtenti = Form.Items.Item(UID_grdUtenti).Specific
		grdUtentiAssegnati = Form.Items.Item(UID_grdUtentiAssegnati).Specific
	End Sub
	Private Sub SetUDSAndBind()
		' The three edit texts are bound to form user data sources, and their values are read and
		' written through those sources rather than through the controls.
		AddOn.AddUDSAndBind(Form, UID_txtChiaveLicenza, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 254)
		AddOn.AddUDSAndBind(Form, UID_txtNumeroUtenti, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
		AddOn.AddUDSAndBind(Form, UID_txtLicenzeDisponibili, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
	End Sub
	Private Sub SetEventFilters()
		' Registers all event types for this form type. RemoveFilters undoes this on unload.
		AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
	End Sub
	Private Sub RemoveFilters()
		AddOn.RemoveEventFilters(FORM_TYPE)
	End Sub

	Private Sub SetData()
		Try
			' The install record is looked up by the add-on name. Its NumeroUtenti becomes the
			' total from which available licences are computed.
			Dim installInfo As Common.BO.AddonInstallInfo = Common.DAL.AddonsDM.GetByName(AddonInfo.Name)

			AddOn.SetUdsValue(Form, UID_txtChiaveLicenza, installInfo.ChiaveLicenza)
			AddOn.SetUdsValue(Form, UID_txtNumeroUtenti, installInfo.NumeroUtenti)

			CaricaGriglieUtenti()
			' Must follow the grid load, because the available count subtracts the assigned grid's
			' row count.
			AggiornaLicenzeDisponibili()
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox(ex.ToString)
		End Try
	End Sub
	Private Sub CaricaGriglieUtenti()
		' Walks the user recordset through its Browser, reading the current record's UserCode and
		' advancing with MoveNext.
		With DAL.UsersDM.GetAll
			Dim licenzeUtente As IList(Of LicenzaUtente) = Servizi.ServiziLicenzaUtente.GetAll

			For i = 0 To .Browser.RecordCount - 1
				' A user who has any licence record is skipped here and appears in the assigned
				' grid instead.
				If Not licenzeUtente.Any(Function(ut) ut.CodiceUtente = .UserCode) Then
					grdUtenti.DataTable.Rows.Add()
					grdUtenti.DataTable.SetValue(UID_ColCodiceUtente, grdUtenti.DataTable.Rows.Count - 1, .UserCode)
				End If

				.Browser.MoveNext()
			Next

			' Assigned rows follow the order of the licence list and include licence holders that
			' are missing from the user table.
			For i = 0 To licenzeUtente.Count - 1
				grdUtentiAssegnati.DataTable.Rows.Add()
				grdUtentiAssegnati.DataTable.SetValue(UID_ColCodiceUtente, i, licenzeUtente(i).CodiceUtente)
			Next
		End With
	End Sub
#End Region

	Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
		If pVal.FormUID <> FormUniqueID Then
			' Opened by the start's user licence check, the form holds back the other forms' events.
			If _StopAddonOnClose Then BubbleEvent = False
			Return
		End If

		If Not pVal.BeforeAction Then
			Select Case pVal.EventType
				Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
					Select Case pVal.ItemUID
						Case UID_cmdAggiungi
							' Only the first selected row, in selection order, is moved. With no
							' selection the button does nothing.
							If grdUtenti.Rows.SelectedRows.Count > 0 Then Manage_cmdAggiungi_Click(grdUtenti.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_SelectionOrder))

						Case UID_cmdRimuovi
							If grdUtentiAssegnati.Rows.SelectedRows.Count > 0 Then Manage_cmdRimuovi_Click(grdUtentiAssegnati.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_SelectionOrder))

						Case UID_cmdOk
							Manage_cmdOK_Click()
						Case UID_cmdInterrompere
							Close()

					End Select
				Case SAPbouiCOM.BoEventTypes.et_DOUBLE_CLICK
					' Row -1 is the column header, so only a double-click on a row header moves
					' that row.
					If pVal.Row > -1 AndAlso pVal.ColUID = UID_ColRowsHeader Then
						Select Case pVal.ItemUID
							Case UID_grdUtenti
								Manage_cmdAggiungi_Click(pVal.Row)
							Case UID_grdUtentiAssegnati
								Manage_cmdRimuovi_Click(pVal.Row)
						End Select
					End If

				Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
					RemoveFilters()
					RemoveHandlers()

			End Select
		End If
	End Sub

	Private Function ControllaDatiAggiungi() As Boolean
		AggiornaLicenzeDisponibili()

		' Example: a total of 5 with 5 assigned rows gives 0, so the add is refused with a
		' status-bar error.
		If CType(AddOn.GetUdsValue(Form, UID_txtLicenzeDisponibili), Integer) <= 0 Then
			AddOn.StatusBarMsg("Licenze disponibili esaurite.",, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
			Return False
		End If

		Return True
	End Function
	Private Sub Manage_cmdAggiungi_Click(riga As Integer)
		' The limit is checked only when adding; a removal always succeeds.
		If riga > -1 AndAlso ControllaDatiAggiungi() Then
			Dim codiceUtente As String = grdUtenti.DataTable.GetValue(UID_ColCodiceUtente, riga)

			grdUtentiAssegnati.DataTable.Rows.Add()
			grdUtentiAssegnati.DataTable.SetValue(UID_ColCodiceUtente, grdUtentiAssegnati.DataTable.Rows.Count - 1, codiceUtente)

			' The source row is removed only after its code has been copied, since the copy reads
			' that row by index.
			grdUtenti.DataTable.Rows.Remove(riga)

			AggiornaLicenzeDisponibili()
		End If
	End Sub
	Private Sub Manage_cmdRimuovi_Click(riga As Integer)
		If riga > -1 Then
			Dim codiceUtente As String = grdUtentiAssegnati.DataTable.GetValue(UID_ColCodiceUtente, riga)

			grdUtenti.DataTable.Rows.Add()
			grdUtenti.DataTable.SetValue(UID_ColCodiceUtente, grdUtenti.DataTable.Rows.Count - 1, codiceUtente)

			grdUtentiAssegnati.DataTable.Rows.Remove(riga)

			AggiornaLicenzeDisponibili()
		End If
	End Sub

	Private Sub AggiornaLicenzeDisponibili()
		' Example: a total of 10 with 3 assigned rows gives 7. The result can be negative when
		' more licences were loaded than the total allows, and then every add is refused.
		Dim licenzeDisponibili As Integer = CType(AddOn.GetUdsValue(Form, UID_txtNumeroUtenti), Integer) - grdUtentiAssegnati.DataTable.Rows.Count

		AddOn.SetUdsValue(Form, UID_txtLicenzeDisponibili, licenzeDisponibili)
	End Sub

	Private Sub Manage_cmdOK_Click()
		Try
			' ControllaDati returns True unconditionally, so pressing OK always attempts the save.
			If ControllaDati() Then
				AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

				' If Salva throws, the form stays open and the error is shown and logged.
				Salva()

				AddOn.StatusBarMsg("Operazione completata.",, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

				Close()
			End If
		Catch ex As Exception
			AddOn.StatusBarMsg("Errore durante l'operazione.",, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
			AddOn.sboApp.MessageBox(ex.Message)
			Common.Servizi.ServiziLog.LogException(ex)
		End Try
	End Sub

	Private Function ControllaDati() As Boolean
		Return True
	End Function
	Private Sub Salva()
		Dim licenzeUtente As New List(Of LicenzaUtente)
		' Every assigned row becomes one licence record, and the whole list is handed to the save
		' service in a single call.
		For i = 0 To grdUtentiAssegnati.Rows.Count - 1
			licenzeUtente.Add(New LicenzaUtente With {.CodiceUtente = grdUtentiAssegnati.DataTable.GetValue(UID_ColCodiceUtente, i)})
		Next

		Servizi.ServiziLicenzaUtente.Salva(licenzeUtente)
	End Sub

	Private Sub Close()
		Form.Close()

		' Both OK and the cancel button go through Close. With the stop flag set, either one shows
		' the message and then invokes the stop action.
		If _StopAddonOnClose Then
			AddOn.sboApp.MessageBox(AddonInfo.Name & " verrà ora arrestato." & vbNewLine & "Riavviare l'Add-On per rendere effettive le modifiche.")
			_StopSub.Invoke()
		End If
	End Sub
End Class
