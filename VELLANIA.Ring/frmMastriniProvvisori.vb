' Shows a list of ledger detail rows in a grouped grid on a SAP Business One form built from an
' XML resource. The constructor creates the form, binds the grid columns and their link types,
' then copies each row object into the grid's DataTable and collapses the grid to its first level.
' The item event handler does the rest. The back button closes the form. The link arrows open the
' related document, journal entry, business partner or account, chosen by the row's registration
' type and row type. Unload removes the event filters, and resize refits the columns.
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn

Partial Public Class frmMastriniProvvisori

    Private FORM_TYPE As String = FORM_TYPE_STAMPA_MASTRINI_PROVVISORI

    ''' <summary>
    ''' The grid item ID and the column IDs below must match the names defined in the form's XML
    ''' resource and its DataTable.
    ''' </summary>
    Const UID_Grd As String = "grdMastr"

    Const UID_ColProvvisoria As String = "Provv"
    Const UID_ColTipoRiga As String = "TipoRiga"
    Const UID_ColTipoRegistrazione As String = "TipoRegist"
    Const UID_ColDataRegistrazione As String = "DataReg"
    Const UID_ColDataScadenza As String = "DataSca"
    Const UID_ColDataDocumento As String = "DataDoc"
    Const UID_ColCodiceBpConto As String = "CodBpConto"
    Const UID_ColNomeSerie As String = "NomeSerie"
    Const UID_ColTipoDoc As String = "TipoDoc"
    Const UID_ColTipoDocNumero As String = "TipoDocNum"
    Const UID_ColIdDocumento As String = "IdDoc"
    Const UID_ColNumeroTransazione As String = "NumTrans"
    Const UID_ColRiferimento1 As String = "Rif1"
    Const UID_ColRiferimento2 As String = "Rif2"
    Const UID_ColRiferimento3 As String = "Rif3"
    Const UID_ColOsservazioni As String = "Osservaz"
    Const UID_ColContoContropartita As String = "ControPart"
    Const UID_ColDescrizioneConto As String = "DesConto"
    Const UID_ColDareDivisaInterna As String = "DareDI"
    Const UID_ColAvereDivisaInterna As String = "AvereDI"
    Const UID_ColSaldoAccumulatoDivisaInterna As String = "SaldoDI"
    Const UID_ColDareDivisaEsterna As String = "DareDE"
    Const UID_ColAvereDivisaEsterna As String = "AvereDE"
    Const UID_ColSaldoAccumulatoDivisaEsterna As String = "SaldoDE"
    Const UID_ColIdSort As String = "IdSort"

    ''' <summary>
    ''' This is the item ID of the button that closes the form through Manage_cmdBack_Click.
    ''' </summary>
    Private Const UID_cmdBack As String = "4"

    Private Grd As SAPbouiCOM.Grid
    Private ColDocEntry As SAPbouiCOM.EditTextColumn
    Private ColTipoDocNumero As SAPbouiCOM.EditTextColumn
    Private ColDataRegistrazione As SAPbouiCOM.EditTextColumn
    Private ColCodiceBpConto As SAPbouiCOM.EditTextColumn

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private _Dto As IList(Of BO.DtoMastriniProvvisoriDettaglio)


    ''' <summary>
    ''' The constructor follows the same order as the preview form: create, freeze, configure, fill,
    ''' unfreeze. Errors are logged. A COMException with ErrorCode -10 is passed over silently, and
    ''' anything else is shown in a message box.
    ''' </summary>
    Sub New(dto As IList(Of BO.DtoMastriniProvvisoriDettaglio))


        _Dto = dto

        Try

            CreateForm()

            Form.Freeze(True)

            FormUniqueID = Form.UniqueID

            SetForm()

            SetData(_Dto)

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso
               CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                'da ignorare
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try

    End Sub

    Private Sub CreateForm()

        Dim creationParams As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        creationParams.FormType = FORM_TYPE
        ' The XML layout from the resources goes through the font-size adaptation before the form
        ' is built from it.
        creationParams.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.MastriniProvvisori)
        creationParams.UniqueID = AddOn.GenerateFormUID
        Form = sboApp.Forms.AddEx(creationParams)

    End Sub

    Public Sub Show()

        If Form IsNot Nothing Then
            Form.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Two standard menu entries are switched off for this form, and form settings are disabled.
    ''' </summary>
    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)

        Form.Settings.Enabled = False

    End Sub

    ''' <summary>
    ''' The link types set here are defaults. For the code column, the link-press handler switches
    ''' the type for each row before the link is followed. The two accumulated-balance columns are
    ''' shown in blue with text style 1.
    ''' </summary>
    Private Sub SetControls()

        Grd = Form.Items.Item(UID_Grd).Specific

        ColDocEntry = Grd.Columns.Item(UID_ColIdDocumento)
        ColDocEntry.LinkedObjectType = "18"
        ColDocEntry.TitleObject.Caption = ""

        ColTipoDocNumero = Grd.Columns.Item(UID_ColTipoDocNumero)
        ColTipoDocNumero.LinkedObjectType = "18"

        ColDataRegistrazione = Grd.Columns.Item(UID_ColDataRegistrazione)
        ColDataRegistrazione.LinkedObjectType = CInt(SAPbouiCOM.BoLinkedObject.lf_JournalEntry).ToString

        ColCodiceBpConto = Grd.Columns.Item(UID_ColCodiceBpConto)
        ColCodiceBpConto.LinkedObjectType = CInt(SAPbouiCOM.BoLinkedObject.lf_BusinessPartner).ToString

        Dim ColorVal As System.Drawing.Color = Drawing.Color.Blue
        ' RGB packs the red, green and blue parts of Color.Blue into the integer colour the grid
        ' column expects.
        Grd.Columns.Item(UID_ColSaldoAccumulatoDivisaInterna).ForeColor = RGB(ColorVal.R, ColorVal.G, ColorVal.B)
        Grd.Columns.Item(UID_ColSaldoAccumulatoDivisaInterna).TextStyle = 1
        Grd.Columns.Item(UID_ColSaldoAccumulatoDivisaEsterna).ForeColor = RGB(ColorVal.R, ColorVal.G, ColorVal.B)
        Grd.Columns.Item(UID_ColSaldoAccumulatoDivisaEsterna).TextStyle = 1

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    ''' <summary>
    ''' All rows are cleared, then dto.Count rows are added in one call, so row i of the table
    ''' matches element i of the list. An empty list gives an empty grid. The flag becomes "Y" or
    ''' "N". Dates and amounts go through the GetGridValue overloads. Errors are logged and shown,
    ''' not rethrown, so a failed fill can leave some rows filled.
    ''' </summary>
    Private Sub SetData(dto As IList(Of BO.DtoMastriniProvvisoriDettaglio))

        Try

            Dim dt As SAPbouiCOM.DataTable = Grd.DataTable

            dt.Rows.Clear()
            dt.Rows.Add(dto.Count)

            For i As Int32 = 0 To dto.Count - 1
                dt.SetValue(UID_ColIdSort, i, dto(i).Id)
                dt.SetValue(UID_ColProvvisoria, i, IIf(dto(i).Provvisoria, "Y", "N"))
                dt.SetValue(UID_ColTipoRiga, i, dto(i).TipoRiga)
                dt.SetValue(UID_ColTipoRegistrazione, i, dto(i).TipoRegistrazione)
                dt.SetValue(UID_ColDataRegistrazione, i, GetGridValue(dto(i).DataRegistrazione))
                dt.SetValue(UID_ColDataScadenza, i, GetGridValue(dto(i).DataScadenza))
                dt.SetValue(UID_ColDataDocumento, i, GetGridValue(dto(i).DataDocumento))
                dt.SetValue(UID_ColCodiceBpConto, i, dto(i).CodiceBpConto)
                dt.SetValue(UID_ColNomeSerie, i, dto(i).NomeSerie)
                dt.SetValue(UID_ColTipoDoc, i, dto(i).TipoDoc)
                dt.SetValue(UID_ColTipoDocNumero, i, dto(i).TipoDocNumero)
                dt.SetValue(UID_ColIdDocumento, i, dto(i).IdDocumento)
                dt.SetValue(UID_ColNumeroTransazione, i, dto(i).NumeroTransazione)
                dt.SetValue(UID_ColRiferimento1, i, dto(i).Riferimento1)
                dt.SetValue(UID_ColRiferimento2, i, dto(i).Riferimento2)
                dt.SetValue(UID_ColRiferimento3, i, dto(i).Riferimento3)
                dt.SetValue(UID_ColOsservazioni, i, dto(i).Osservazioni)
                dt.SetValue(UID_ColContoContropartita, i, dto(i).ContoContropartita)
                dt.SetValue(UID_ColDescrizioneConto, i, dto(i).DescrizioneConto)
                dt.SetValue(UID_ColDareDivisaInterna, i, GetGridValue(dto(i).DareDivisaInterna))
                dt.SetValue(UID_ColAvereDivisaInterna, i, GetGridValue(dto(i).AvereDivisaInterna))
                dt.SetValue(UID_ColSaldoAccumulatoDivisaInterna, i, GetGridValue(dto(i).SaldoAccumulatoDivisaInterna))
                dt.SetValue(UID_ColDareDivisaEsterna, i, GetGridValue(dto(i).DareDivisaEsterna))
                dt.SetValue(UID_ColAvereDivisaEsterna, i, GetGridValue(dto(i).AvereDivisaEsterna))
                dt.SetValue(UID_ColSaldoAccumulatoDivisaEsterna, i, GetGridValue(dto(i).SaldoAccumulatoDivisaEsterna))
            Next

            dt = Nothing

            ResizeColumns()

            ' Collapse is applied only after all rows are in, so the grouped grid opens showing
            ' the first level.
            Grd.CollapseLevel = 1

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Zero returns the integer 0, and any other amount is converted to Double. For example, 12.50D
    ''' gives 12.5. With no As clause the return type is Object.
    ''' </summary>
    Private Function GetGridValue(value As Decimal)

        If value = 0 Then
            Return 0
        Else
            Return Convert.ToDouble(value)
        End If

    End Function

    ''' <summary>
    ''' The default Date value, which an unset date holds, becomes an empty string, so such dates
    ''' show as a blank cell.
    ''' </summary>
    Private Function GetGridValue(value As Date)

        If value = CDate(Nothing) Then
            Return ""
        Else
            Return value
        End If

    End Function

    Private Sub ResizeColumns()

        Grd.AutoResizeColumns()

    End Sub

    ''' <summary>
    ''' Link presses are handled before the action so that the default link behaviour can be stopped
    ''' or changed first.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> FormUniqueID Then Exit Sub

        Try

            If pVal.BeforeAction Then

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                        Select Case pVal.ItemUID

                            Case UID_cmdBack

                                Manage_cmdBack_Click()

                        End Select

                    Case SAPbouiCOM.BoEventTypes.et_MATRIX_LINK_PRESSED

                        ' The grid row is mapped to its DataTable row because grouping and
                        ' collapsing make the visible row index differ from the table index.
                        Dim sRow As Integer = Grd.GetDataTableRowIndex(pVal.Row)

                        ' For "PN" and "PNP" rows, the document opens with the type taken from the
                        ' TipoDoc column. For "BD" rows, it opens as a draft. Default link
                        ' handling is stopped even when no case matches.
                        If pVal.ColUID = UID_ColTipoDocNumero OrElse pVal.ColUID = UID_ColIdDocumento Then

                            Select Case Grd.DataTable.GetValue(UID_ColTipoRegistrazione, sRow).ToString
                                Case "PN", "PNP"
                                    AddOn.OpenBusinessObjectInApplication(Grd.DataTable.GetValue(UID_ColIdDocumento, sRow).ToString, Grd.DataTable.GetValue(UID_ColTipoDoc, sRow).ToString)
                                Case "BD"
                                    AddOn.OpenBusinessObjectInApplication(Grd.DataTable.GetValue(UID_ColIdDocumento, sRow).ToString, SAPbouiCOM.BoLinkedObject.lf_Drafts)
                            End Select

                            BubbleEvent = False

                        End If

                        ' The date column opens the posting by its transaction number: a journal
                        ' voucher for "PNP" and a journal posting for "PN".
                        If pVal.ColUID = UID_ColDataRegistrazione Then

                            Select Case Grd.DataTable.GetValue(UID_ColTipoRegistrazione, sRow).ToString
                                Case "PNP"
                                    AddOn.OpenBusinessObjectInApplication(Grd.DataTable.GetValue(UID_ColNumeroTransazione, sRow).ToString, SAPbouiCOM.BoLinkedObject.lf_JournalVoucher)
                                Case "PN"
                                    AddOn.OpenBusinessObjectInApplication(Grd.DataTable.GetValue(UID_ColNumeroTransazione, sRow).ToString, SAPbouiCOM.BoLinkedObject.lf_JournalPosting)
                            End Select

                            BubbleEvent = False

                        End If

                        ' A group header row has no data of its own, so the next row, its first
                        ' child, gives the row type. Here BubbleEvent stays True, so the platform
                        ' follows the link with the link type set just before. "B" opens a
                        ' business partner, "C" opens a general ledger account, and any other
                        ' value clears the link.
                        If pVal.ColUID = UID_ColCodiceBpConto Then

                            If Not Grd.Rows.IsLeaf(pVal.Row) Then
                                sRow = Grd.GetDataTableRowIndex(pVal.Row + 1)
                            End If

                            Select Case Grd.DataTable.GetValue(UID_ColTipoRiga, sRow).ToString
                                Case "B"
                                    ColCodiceBpConto.LinkedObjectType = CInt(SAPbouiCOM.BoLinkedObject.lf_BusinessPartner).ToString
                                Case "C"
                                    ColCodiceBpConto.LinkedObjectType = CInt(SAPbouiCOM.BoLinkedObject.lf_GLAccounts).ToString
                                Case Else
                                    ColCodiceBpConto.LinkedObjectType = ""
                            End Select

                        End If

                End Select

            Else

                ' After-action events: unload removes the event filters, and resize refits the
                ' column widths to the new grid size.
                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

                        RemoveFilters()

                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE

                        ResizeColumns()

                End Select

            End If

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try

    End Sub

    Private Sub Manage_cmdBack_Click()

        Close()

    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

End Class
