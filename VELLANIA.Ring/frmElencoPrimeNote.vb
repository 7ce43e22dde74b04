' Lists journal entries, passed in by the caller, in a grid under a title that the caller also
' supplies. The constructor builds the form from an XML resource and freezes it. While frozen, the
' transaction-number column is linked to journal entries and the rows are filled; then the form is
' unfrozen. Show centres the form and makes it visible. Events are matched against the form UID
' saved at creation and handled only after action: unload removes the filters and resize re-fits
' the columns.
Imports VELLANIA.Common

Partial Public Class frmElencoPrimeNote
	Private FORM_TYPE As String = $"{AddOn.ID}_ElencoPrimeNote"

	Private Const UID_grdDoc As String = "grdDoc"
	Private Const UID_ColNumeroTransazione As String = "TransId"
	Private Const UID_ColNumero As String = "Number"
	Private Const UID_ColDataRegistrazione As String = "RefDate"
	Private Const UID_ColTotale As String = "LocTotal"
	Private Const UID_ColOsservazioni As String = "Memo"

	Private grdDoc As SAPbouiCOM.Grid
	Private ColNumeroTransazione As SAPbouiCOM.EditTextColumn

	Private Form As SAPbouiCOM.Form
	Private FormUniqueID As String
	Private _PrimeNote As IList(Of BO.DtoPrimaNota)
	Public Sub New(titolo As String, primeNote As IList(Of BO.DtoPrimaNota))
		_PrimeNote = primeNote

		Try
			CreateForm()

			Form.Freeze(True)

			FormUniqueID = Form.UniqueID

			SetForm()
			' Set after SetForm, while the form is frozen, so it replaces whatever title the XML
			' resource defines.
			Form.Title = titolo

			SetData(_PrimeNote)

			Form.Freeze(False)

			AddOn.StatusBarMsg()
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString}")
		End Try
	End Sub

	Private Sub CreateForm()
		Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
		oFormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
		oFormCreationParams.FormType = FORM_TYPE
		oFormCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ElencoPrimeNote)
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

		Form.EnableMenu("1282", False)
		Form.EnableMenu("1281", False)
		Form.Settings.Enabled = False
	End Sub
	Private Sub SetControls()
		grdDoc = Form.Items.Item(UID_grdDoc).Specific
		ColNumeroTransazione = grdDoc.Columns.Item(UID_ColNumeroTransazione)
		' Link arrows in this column always open journal entries. The enum value is turned into
		' the numeric string that the property takes.
		ColNumeroTransazione.LinkedObjectType = CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString
	End Sub
	Private Sub SetUDSAndBind()
	End Sub
	Private Sub SetData(primeNote As IList(Of BO.DtoPrimaNota))
		Try
			With grdDoc.DataTable
				.Rows.Clear()
				' All rows are added at once and then filled by index. An empty list leaves the
				' grid empty without error.
				.Rows.Add(primeNote.Count)
				For i = 0 To primeNote.Count - 1
					.SetValue(UID_ColNumeroTransazione, i, primeNote(i).NumeroTransazione)
					.SetValue(UID_ColNumero, i, primeNote(i).Numero)
					.SetValue(UID_ColDataRegistrazione, i, primeNote(i).DataRegistrazione)
					' Totale is converted to Double before it is written into the grid's data
					' table.
					.SetValue(UID_ColTotale, i, Convert.ToDouble(primeNote(i).Totale))
					.SetValue(UID_ColOsservazioni, i, primeNote(i).Osservazioni)
				Next
			End With

			ResizeColumns()
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox(ex.ToString)
		End Try
	End Sub
	Private Sub ResizeColumns()
		grdDoc.AutoResizeColumns()
	End Sub
#End Region

	Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
		If pVal.FormUID = FormUniqueID Then
			' No before-action handling is needed, because links open with the fixed journal-entry
			' type set in SetControls.
			If Not pVal.BeforeAction Then

				Select Case pVal.EventType
					Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
						RemoveFilters()

					Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
						ResizeColumns()

				End Select
			End If
		End If
	End Sub

	Public Sub Close()
		Form.Close()
	End Sub
End Class
