' Shows a list of leasing documents supplied by the caller in a grid, one row per DTO, with
' automatic totals under the two amount columns. The constructor builds the form from the embedded
' XML resource and freezes it. It wires the grid, fills the grid's DataTable from the list, and
' then unfreezes the form. Any error during construction is logged and shown in a message box
' rather than propagated. The item event handler ignores events of other forms. Before a link
' opens, it retargets the DocEntry link to the clicked row's object type. It re-fits columns on
' resize and drops event filters on unload.
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.ServiziContrattoLeasing


Partial Public Class frmElencoDocumentiLeasing

    Private FORM_TYPE As String = String.Format("{0}_ElencoDocumentiLeasing", "BRABENEX")

    ''' <summary>
    ''' These item and column UIDs must match the grid and its DataTable columns in the
    ''' ElencoDocumentiLeasing XML resource, or Items.Item and SetValue fail.
    ''' </summary>
    Private Const UID_grdDoc As String = "grdDoc"

    Private Const UID_ColDescrizione As String = "DescDoc"
    Private Const UID_ColObjType As String = "ObjType"
    Private Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColDocNum As String = "DocNum"
    Private Const UID_ColDocDate As String = "DocDate"
    Private Const UID_ColCardCode As String = "CardCode"
    Private Const UID_ColCardName As String = "CardName"
    Private Const UID_ImportoInclusoInProspetto As String = "ImpInc"
    Private Const UID_ImportoEclusoInProspetto As String = "ImpEsc"
    Private Const UID_cmdOK As String = "1"

    Private grdDoc As SAPbouiCOM.Grid
    ''' <summary>
    ''' Kept as a field so the event handler can change LinkedObjectType on each link click.
    ''' </summary>
    Private ColDocEntry As SAPbouiCOM.EditTextColumn

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Private _Docs As IList(Of DtoDocumentoLeasing)

    Public Sub New(ByVal titolo As String, _
                   ByVal docs As IList(Of DtoDocumentoLeasing))

        _Docs = docs

        Try
            CreateForm()

            Form.Freeze(True)

            ' Stored so the event handler can discard events raised by other forms.
            FormUniqueID = Form.UniqueID

            SetForm()

            Form.Title = titolo

            SetData(_Docs)

            Form.Freeze(False)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
        End Try
    End Sub

    Private Sub CreateForm()
        Dim frmParams As SAPbouiCOM.FormCreationParams = DirectCast(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)

        frmParams.FormType = FORM_TYPE
        frmParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ElencoDocumentiLeasing)
        frmParams.UniqueID = GenerateFormUID()

        Form = sboApp.Forms.AddEx(frmParams)
    End Sub

    Public Sub Show()
        If Not Form Is Nothing Then Form.Visible = True
    End Sub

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

        ColDocEntry = grdDoc.Columns.Item(UID_ColDocEntry)
        ' Starting link target only; it is overwritten from the row's ObjType whenever a link is
        ' pressed.
        ColDocEntry.LinkedObjectType = "18"
        ' The caption is emptied because ResizeColumns narrows this column to show only the link
        ' arrow.
        ColDocEntry.TitleObject.Caption = ""
        ' With bst_Auto the grid shows a running total under each amount column.
        CType(grdDoc.Columns.Item(UID_ImportoInclusoInProspetto), SAPbouiCOM.EditTextColumn).ColumnSetting.SumType = SAPbouiCOM.BoColumnSumType.bst_Auto
        CType(grdDoc.Columns.Item(UID_ImportoEclusoInProspetto), SAPbouiCOM.EditTextColumn).ColumnSetting.SumType = SAPbouiCOM.BoColumnSumType.bst_Auto
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetData(docs As IList(Of DtoDocumentoLeasing))
        Try
            With grdDoc.DataTable
                ' Clearing first and then adding exactly docs.Count rows keeps the table in step
                ' with the list, so with three DTOs rows 0 to 2 are written in list order.
                .Rows.Clear()
                .Rows.Add(docs.Count)
                For r = 0 To docs.Count - 1
                    .SetValue(UID_ColObjType, r, docs(r).ObjectType)
                    ' The description column is derived from the object type, not read from the
                    ' DTO.
                    .SetValue(UID_ColDescrizione, r, Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(docs(r).ObjectType))
                    .SetValue(UID_ColDocEntry, r, docs(r).DocEntry)
                    .SetValue(UID_ColDocNum, r, docs(r).DocNum)
                    .SetValue(UID_ColDocDate, r, docs(r).DocDate)
                    .SetValue(UID_ColCardCode, r, docs(r).CardCode)
                    .SetValue(UID_ColCardName, r, docs(r).CardName)
                    ' Amounts are converted to Double before they are stored in the DataTable
                    ' column.
                    .SetValue(UID_ImportoInclusoInProspetto, r, Convert.ToDouble(docs(r).ImportoInclusoInProspetto))
                    .SetValue(UID_ImportoEclusoInProspetto, r, Convert.ToDouble(docs(r).ImportoEsclusoProspetto))
                Next
            End With

            ResizeColumns()

        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    Private Sub ResizeColumns()
        grdDoc.AutoResizeColumns()

        ' Runs after AutoResizeColumns so the fixed 16-pixel width is not overwritten by
        ' auto-fitting.
        grdDoc.Columns.Item(UID_ColDocEntry).Width = 16
    End Sub


    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction = True Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED
                        ' pVal.Row is the visible grid row, which GetDataTableRowIndex maps to the
                        ' DataTable row. Doing this before the action lets the link open the
                        ' object type stored for that row.
                        ColDocEntry.LinkedObjectType = grdDoc.DataTable.GetValue(UID_ColObjType, grdDoc.GetDataTableRowIndex(pVal.Row)).ToString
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
