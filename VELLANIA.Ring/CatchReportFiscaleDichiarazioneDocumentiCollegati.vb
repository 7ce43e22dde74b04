' Binds to an SAP Business One report form that holds a VAT matrix and adds a right-click
' "Documenti collegati" popup with a report entry. The constructor looks up the form, freezes it,
' and runs SetControls, SetUDSAndBind and SetHandlers. It then stores in ListenEvents whether the
' matrix item is visible, and when that is False the right-click and menu handlers ignore all
' events. Choosing the entry calls GetDto, which reads a snapshot of the matrix, keeps the
' non-header rows and expands each one with its linked documents from ServiziDocumentoCollegato.
' The result goes to frmReportIvaDocumentiCollegati.
Imports VELLANIA.Common

Partial Public Class CatchReportFiscaleDichiarazioneDocumentiCollegati

#Region " Variabili Form "

	Private Const UID_Matrix As String = "5"

	'Matrix
	Private Const UID_ColRigaIntestazione As Integer = 21
	Private Const UID_ColTipoOggetto As Integer = 22
	Private Const UID_ColIdOggetto As Integer = 23
	Private Const UID_ColDataRegistrazione As Integer = 15
	Private Const UID_ColTipoNumeroDoc As Integer = 9
	Private Const UID_ColRiferimentoDocumento As Integer = 34
	Private Const UID_ColDataDocumento As Integer = 16
	Private Const UID_ColRagioneSociale As Integer = 11
	Private Const UID_ColImponibile As Integer = 18
	Private Const UID_ColImposta As Integer = 20
	Private Const UID_ColAliquotaIVA As Integer = 6
	Private Const UID_ColDescrizioneImpostaIVA As Integer = 4


#End Region

	Private Mtx As SAPbouiCOM.Matrix
	Private Form As SAPbouiCOM.Form
	Private FormUniqueID As String
	''' <summary>
	''' Set once in SetForm. It gates RightClickEvent and MenuEvent.
	''' </summary>
	Private ListenEvents As Boolean

	Public Sub New(ByVal formUID As String)
		Try
			FormUniqueID = formUID
			Form = AddOn.sboApp.Forms.Item(FormUniqueID)

			Form.Freeze(True)
			SetForm()
			Form.Freeze(False)

		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
		End Try
	End Sub

	Private Sub SetForm()
		SetControls()
		SetUDSAndBind()
		SetHandlers()
		' Visibility is captured only at construction, so a later change in the matrix's
		' visibility does not change ListenEvents.
		ListenEvents = Form.Items.Item(UID_Matrix).Visible
	End Sub

	Private Sub SetControls()
		Mtx = Form.Items.Item(UID_Matrix).Specific
	End Sub

	Private Sub SetUDSAndBind()

	End Sub


#Region " Events "

	Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
		If pVal.FormUID <> FormUniqueID Then Return

		Select Case pVal.EventType
			Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
				' Handlers are removed only after the unload has happened, not when it is
				' requested.
				If Not pVal.BeforeAction Then
					RemoveHandlers()
				End If

		End Select
	End Sub

	Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

	End Sub

#End Region


#Region " MENU CONTESTUALE "

	Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
		If Not ListenEvents OrElse eventInfo.FormUID <> FormUniqueID Then Return

		Try
			' The popup is offered only for a right-click on the form background before the
			' action, and only while the matrix has at least one row.
			If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = "" AndAlso Mtx.RowCount > 0 Then
				CreaMenuContestuale()
			Else
				RimuoviMenuContestuale()
			End If
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox(ex.ToString)
			' Removing the menu on error as well keeps a partly added popup from staying in the
			' menu.
			RimuoviMenuContestuale()
		End Try
	End Sub
	''' <summary>
	''' Creazione Menu Contestuale
	''' </summary>
	Private Sub CreaMenuContestuale()
		' Adds a popup at position 2 under menu 1280 with a single string child.
		' RimuoviMenuContestuale removes only the popup UID.
		With AddOn.sboApp.Menus.Item("1280").SubMenus.Add(UID_MY_MENU_DOCLINKMAIN, "Documenti collegati", SAPbouiCOM.BoMenuType.mt_POPUP, 2)
			.SubMenus.Add(UID_MY_MENU_DOCLINKREPORTIVA, "Report IVA documenti collegati", SAPbouiCOM.BoMenuType.mt_STRING, 1)
		End With
	End Sub

	Private Sub RimuoviMenuContestuale()
		AddOn.EliminaMenu(UID_MY_MENU_DOCLINKMAIN)
	End Sub

	Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
		' Menu events carry no form UID, so ListenEvents together with Form.Selected decide
		' whether this instance reacts.
		If Not ListenEvents Then Return

		Try
			If Form.Selected AndAlso Not pVal.BeforeAction Then
				Select Case pVal.MenuUID
					Case UID_MY_MENU_DOCLINKREPORTIVA
						AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
						MostraReportIva()

				End Select
			End If

		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
			AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
		End Try
	End Sub

	Private Sub MostraReportIva()
		Dim reportIvaDoc = GetDto()
		AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

		Dim frm As New frmReportIvaDocumentiCollegati(reportIvaDoc)
		frm.Show()

		AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

	End Sub

	''' <summary>
	''' Builds one DTO per detail row of the matrix. Each additional linked document gets its own
	''' extra DTO, which only carries linked-document fields.
	''' </summary>
	Private Function GetDto() As IList(Of BO.DtoReportIvaDocumentiCollegati)
		Dim list As New List(Of BO.DtoReportIvaDocumentiCollegati)
		Dim dto As BO.DtoReportIvaDocumentiCollegati
		Dim matrix = Common.Servizi.ServiziMatrix.GetNetMatrix(Mtx)

		For i = 0 To matrix.Rows.Length - 1
			' "N" marks a detail row. Rows with any other value are headers and are skipped.
			If matrix.Rows(i).Columns(UID_ColRigaIntestazione).Value = "N" Then
				'Righe da importare nel report

				dto = New BO.DtoReportIvaDocumentiCollegati
				dto.TipoOggetto = matrix.Rows(i).Columns(UID_ColTipoOggetto).Value
				dto.IdOggetto = CInt(matrix.Rows(i).Columns(UID_ColIdOggetto).Value)
				dto.DataRegistrazione = matrix.Rows(i).Columns(UID_ColDataRegistrazione).Value
				dto.TipoNumeroDocumento = matrix.Rows(i).Columns(UID_ColTipoNumeroDoc).Value
				dto.RiferimentoDocumento = matrix.Rows(i).Columns(UID_ColRiferimentoDocumento).Value
				dto.DataDocumento = matrix.Rows(i).Columns(UID_ColDataDocumento).Value
				dto.RagioneSociale = matrix.Rows(i).Columns(UID_ColRagioneSociale).Value
				Dim impo As String = matrix.Rows(i).Columns(UID_ColImponibile).Value
				' The local currency code is detected from the taxable amount only, then stripped
				' before Decimal.Parse. For example, if DivisaLocale were "EUR", the text "EUR
				' 250.00" becomes " 250.00". That parses to 250 under a culture that uses '.' as
				' its decimal separator, since the default style allows surrounding spaces.
				If impo.Contains(Context.B1Params.DivisaLocale) Then
					dto.CodiceDivisa = Context.B1Params.DivisaLocale
				End If
				dto.Imponibile = Decimal.Parse(impo.Replace(Context.B1Params.DivisaLocale, ""))
				dto.Imposta = Decimal.Parse(matrix.Rows(i).Columns(UID_ColImposta).Value.Replace(Context.B1Params.DivisaLocale, ""))
				dto.AliquotaIVA = Decimal.Parse(matrix.Rows(i).Columns(UID_ColAliquotaIVA).Value)
				dto.DescrizioneImpostaIva = matrix.Rows(i).Columns(UID_ColDescrizioneImpostaIVA).Value

				' The DTO is added before its linked documents are read. Because it is a
				' reference, filling it afterwards still changes the entry in the list.
				list.Add(dto)

				Dim docCollegati = ServiziDocumentoCollegato.GetDocumentiCollegati(dto.TipoOggetto, dto.IdOggetto)
				For Each doc In docCollegati
					' The first linked document is merged into the matrix row's DTO, and each
					' later one is appended right after it. For example, three linked documents
					' give one filled row plus two extra rows. With none, the row has no
					' linked-document data.
					If docCollegati.IndexOf(doc) = 0 Then
						FillDtoDocCollegato(dto, doc)
					Else
						Dim dto2 As New BO.DtoReportIvaDocumentiCollegati
						FillDtoDocCollegato(dto2, doc)
						list.Add(dto2)
					End If
				Next
			End If

		Next

		Return list
	End Function

	Private Sub FillDtoDocCollegato(ByRef dto As BO.DtoReportIvaDocumentiCollegati, ByVal doc As BO.Documento)
		dto.DocumentoCollegatoTipoOggetto = doc.ObjectType
		dto.DocumentoCollegatoIdOggetto = doc.DocEntry
		' The type-number label is the document type code from ServiziDocumento, a space, then
		' DocNum.
		dto.DocumentoCollegatoTipoNumero = Common.Servizi.ServiziDocumento.GetCodiceTipoDocumento(doc.ObjectType) & " " & doc.DocNum
		dto.DocumentoCollegatoData = doc.DocDate
		dto.DocumentoCollegatoRagioneSociale = doc.CardName
	End Sub

#End Region

End Class
