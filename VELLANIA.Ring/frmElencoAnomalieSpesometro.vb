' Shows a read-only list of anomalies, passed in by the caller, in a grid built from an XML form
' resource. The constructor creates the form, freezes it while controls are looked up, configured
' and filled, and then unfreezes it; Show only centres the form and makes it visible. The
' item-event handler reacts only to events whose form UID matches the one saved at creation. It
' expands or collapses row groups, sends link arrows to the right target, and re-fits the columns
' after a resize.
Imports VELLANIA.Common

Partial Public Class frmElencoAnomalieSpesometro
	Private FORM_TYPE As String = $"{AddOn.ID}_ElencoAnomalieSpesometro"

	Private Const UID_lblAnomalie As String = "4"

	Private Const UID_grdDoc As String = "grdDoc"
	Private Const UID_ColCardCode As String = "CardCode"
	Private Const UID_ColCardName As String = "CardName"
	Private Const UID_ColObjType As String = "ObjType"
	Private Const UID_ColDocEntry As String = "DocEntry"
	Private Const UID_ColObjTypeDesc As String = "DescDoc"
	Private Const UID_ColDocNum As String = "DocNum"
	Private Const UID_ColDocDate As String = "DocDate"
	Private Const UID_ColAnomalia As String = "Anomalia"
	Private Const UID_cmdOK As String = "1"
	Private Const UID_cmdEsplodere As String = "6"
	Private Const UID_cmdComprimere As String = "5"

	Private grdDoc As SAPbouiCOM.Grid
	Private ColDocEntry As SAPbouiCOM.EditTextColumn
	Private lblAnomalie As SAPbouiCOM.StaticText

	Private Form As SAPbouiCOM.Form
	Private FormUniqueID As String
	Private _Docs As IList(Of BO.DtoAnomaliaSpesometro)
	''' <summary>
	''' The list is taken as is. A Nothing list makes SetData throw, and SetData logs and reports
	''' that itself, so construction still reaches the unfreeze with an empty grid.
	''' </summary>
	Public Sub New(anomalie As IList(Of BO.DtoAnomaliaSpesometro))
		_Docs = anomalie

		Try
			CreateForm()

			Form.Freeze(True)

			' Saved so the event handler can ignore events raised by other forms, including other
			' instances of this same form type.
			FormUniqueID = Form.UniqueID

			SetForm()

			SetData(_Docs)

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
		oFormCreationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ElencoAnomalieSpesometro)
		oFormCreationParams.UniqueID = AddOn.GenerateFormUID
		Form = AddOn.sboApp.Forms.AddEx(oFormCreationParams)
	End Sub
	Public Sub Show()
		' Form stays Nothing only when CreateForm failed before AddEx returned, and Show then does
		' nothing.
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
		SetControlsProperties()

		' Disables two menu entries on this form and turns off its form settings.
		Form.EnableMenu("1282", False)
		Form.EnableMenu("1281", False)
		Form.Settings.Enabled = False
	End Sub
	Private Sub SetControls()
		grdDoc = Form.Items.Item(UID_grdDoc).Specific
		ColDocEntry = grdDoc.Columns.Item(UID_ColDocEntry)
		lblAnomalie = Form.Items.Item(UID_lblAnomalie).Specific
	End Sub
	Private Sub SetUDSAndBind()
	End Sub
	Private Sub SetControlsProperties()
		' This is only a default link target, because one column holds documents of several types.
		' The event handler overwrites it with the clicked row's ObjType just before each link
		' opens. The caption is blanked so the column shows only link arrows.
		ColDocEntry.LinkedObjectType = "18"
		ColDocEntry.TitleObject.Caption = ""
		' Groups the grid rows by its first column, which is what the expand and collapse buttons
		' act on.
		grdDoc.CollapseLevel = 1
	End Sub
	Private Sub SetData(docs As IList(Of BO.DtoAnomaliaSpesometro))
		Try
			With grdDoc.DataTable
				.Rows.Clear()
				' All rows are added in one call. With 3 anomalies, rows 0 to 2 exist before any
				' value is set.
				.Rows.Add(docs.Count)
				For i = 0 To docs.Count - 1
					.SetValue(UID_ColCardCode, i, docs(i).CardCode)
					.SetValue(UID_ColCardName, i, docs(i).CardName)
					' Anomalies with no document leave the type, description, document and date
					' columns at their defaults, so those rows carry no document link.
					If docs(i).DocEntry.HasValue Then
						.SetValue(UID_ColObjType, i, docs(i).ObjectType)
						.SetValue(UID_ColObjTypeDesc, i, Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(docs(i).ObjectType))
						.SetValue(UID_ColDocEntry, i, docs(i).DocEntry)
						.SetValue(UID_ColDocNum, i, docs(i).DocNum)
						.SetValue(UID_ColDocDate, i, docs(i).DocDate)
					End If
					.SetValue(UID_ColAnomalia, i, docs(i).Anomalia)
				Next
			End With
			' For example, 3 anomalies give the caption "3 anomalie rilevate:".
			lblAnomalie.Caption = docs.Count & " anomalie rilevate:"

			ResizeColumns()
		Catch ex As Exception
			Common.Servizi.ServiziLog.LogException(ex)
			AddOn.sboApp.MessageBox(ex.ToString)
		End Try
	End Sub
	Private Sub ResizeColumns()
		grdDoc.AutoResizeColumns()

		' Overrides the auto-resize for the caption-less link column so it stays narrow. This runs
		' again after every form resize.
		grdDoc.Columns.Item(UID_ColDocEntry).Width = 16
	End Sub
#End Region

	Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
		If pVal.FormUID = FormUniqueID Then
			' Before-action handling runs ahead of the default processing, so the link target can
			' be swapped or the default link cancelled.
			If pVal.BeforeAction Then
				Select Case pVal.EventType

					Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
						Select Case pVal.ItemUID
							Case UID_cmdEsplodere
								grdDoc.Rows.ExpandAll()
							Case UID_cmdComprimere
								grdDoc.Rows.CollapseAll()
						End Select

					Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED
						Select Case pVal.ColUID
							Case UID_ColDocEntry, UID_ColCardName
								If pVal.ColUID = UID_ColDocEntry Then
									' The type is set before the default link runs, so the arrow
									' opens the document type stored in that row. The event keeps
									' bubbling.
									ColDocEntry.LinkedObjectType = AddOn.GetGridCellValue(grdDoc, UID_ColObjType, pVal.Row)
								Else
									' Cancels the default link on the name column and opens the
									' business partner form for that row's card code instead.
									BubbleEvent = False

									Dim cardCode As String = AddOn.GetGridCellValue(grdDoc, UID_ColCardCode, pVal.Row)
									AddOn.sboApp.OpenForm(SAPbouiCOM.BoFormObjectEnum.fo_BusinessPartner, "", cardCode)
								End If
						End Select
				End Select
			Else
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
