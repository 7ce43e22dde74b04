' Shows the stored IVA register page progressives in an SAP Business One grid and lets the user
' change the last page of editable rows, delete rows, and save both on OK. The constructor builds
' the form from an XML resource, binds the grid, registers event filters, calls AddHandlers, fills
' the period combo and then loads the rows. Edits are tracked per row in the Modificato column,
' and deletions are queued in ListaEliminati. Salva later sends the updates and then the
' deletions, after which SetData reloads the grid. On FORM_UNLOAD the filters and handlers are
' removed again.
Imports SAPbouiCOM

Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.XmlStructure

Partial Public Class frmRegistriIvaProgressivi

#Region "Variables declarations"
    ''' <summary>
    ''' Used both as the form type at creation and as the key under which event filters are added
    ''' and later removed.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_REGISTRI_IVA_PROGRESSIVI

    Private UID_grdProgressivi As String = "grdProgres"
    ''' <summary>
    ''' Pressing this item runs the validation and save path in Manage_cmdOK_Click.
    ''' </summary>
    Private UID_cmdOk As String = "1"

    Private Const UID_ColIdProgressivo As String = "Code"
    Private Const UID_ColCodRegistro As String = "CodRegIva"
    Private Const UID_ColNomeRegistro As String = "DesRegIva"
    Private Const UID_ColPeriodo As String = "Periodo"
    Private Const UID_ColAnno As String = "Anno"
    Private Const UID_ColPagInizio As String = "PagInizio"
    Private Const UID_ColPagFine As String = "PagFine"
    ''' <summary>
    ''' Holds 0 for rows as loaded and 1 once an editable row has a validated change; ControllaDati
    ''' and Salva look only at rows holding 1.
    ''' </summary>
    Private Const UID_ColModificato As String = "Modificato"

    ''' <summary>
    ''' Column UID reported when the user right-clicks a row header; the delete menu is enabled only
    ''' there.
    ''' </summary>
    Private Const UID_ColRowsHeader As String = "RowsHeader"

    Private grdProgressivi As SAPbouiCOM.Grid
#End Region

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Cached so the application-wide item and right-click handlers can ignore events belonging to
    ''' other forms.
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' Ids of rows removed from the grid but not yet deleted in storage; cleared only after every
    ''' Elimina call in Salva has returned.
    ''' </summary>
    Private ListaEliminati As New List(Of String)

    Public Sub New()
        MyBase.New()
        Try
            ' The form stays frozen during setup so the grid is not redrawn for each step;
            ' FormUniqueID is captured before SetForm registers handlers that compare against it.
            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
            AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' A COMException with ErrorCode -10 is only logged; any other failure is also shown to
            ' the user.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim creationPackage As SAPbouiCOM.FormCreationParams

        creationPackage = AddOn.sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
        creationPackage.FormType = FORM_TYPE
        ' The form XML from resources is passed through the font-size adaptation before the form
        ' is created from it.
        creationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.RegistriIvaProgressivi)
        creationPackage.UniqueID = AddOn.GenerateFormUID()

        Form = AddOn.sboApp.Forms.AddEx(creationPackage)
    End Sub

    Public Sub Show()
        If Me.Form IsNot Nothing Then
            Call Common.UI.UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If
    End Sub

#Region "Set Form"

    Private Sub SetForm()
        'Controlli
        SetControls()
        'Udd e binding
        SetUDSAndBind()
        'Filtri
        SetEventFilters()
        'Aggiungi gestori
        AddHandlers()
        'Caricamento combo e griglie
        LoadCombo()
        ' Runs after LoadCombo so the period codes loaded into the grid already have matching
        ' valid values to show as descriptions.
        SetData()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)

        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        grdProgressivi = Form.Items.Item(UID_grdProgressivi).Specific
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    '''' <summary>
    '''' Gestione dei filtri
    '''' </summary>
    Private Sub SetEventFilters()
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

#End Region

    Private Sub LoadCombo()
        Dim ColumnCombo As ComboBoxColumn
        Dim PeriodoList As IEnumerable(Of BO.PeriodoIva)

        ' The Periodo column is a combo: cells store CodPeriodo, and cdt_Description makes the
        ' grid display DesPeriodo instead.
        ColumnCombo = grdProgressivi.Columns.Item(UID_ColPeriodo)
        ColumnCombo.DisplayType = BoComboDisplayType.cdt_Description

        ' Periods for both INC and IVA modes are merged into one set of valid values.
        PeriodoList = Servizi.ServiziStampeFiscali.GetPeriodi({BO.EnumModalitaIVA.INC, BO.EnumModalitaIVA.IVA})
        For Each periodo In PeriodoList
            ColumnCombo.ValidValues.Add(periodo.CodPeriodo, periodo.DesPeriodo)
        Next
    End Sub

    Private Sub SetData()
        Try
            ' Rebuilds the whole grid from GetAll, so any unsaved edits are discarded and every
            ' row starts with Modificato set to 0.
            Dim ListaProgressivi As IList(Of BO.RegistroIvaProgressivo) = Servizi.ServiziRegistroIvaProgressivo.GetAll()
            Dim tableData As New B1DataTableStructure.DataTable

            For i As Integer = 0 To ListaProgressivi.Count - 1
                Dim rowData As New B1DataTableStructure.Row
                rowData.AddCell(UID_ColIdProgressivo, ListaProgressivi(i).Id)
                rowData.AddCell(UID_ColCodRegistro, ListaProgressivi(i).CodiceRegistroIva)
                rowData.AddCell(UID_ColNomeRegistro, ListaProgressivi(i).DescrizioneRegistroIva)
                rowData.AddCell(UID_ColPeriodo, ListaProgressivi(i).Periodo)
                rowData.AddCell(UID_ColAnno, ListaProgressivi(i).Anno)
                rowData.AddCell(UID_ColPagInizio, ListaProgressivi(i).PaginaIniziale)
                rowData.AddCell(UID_ColPagFine, ListaProgressivi(i).PaginaFinale)
                rowData.AddCell(UID_ColModificato, 0)

                tableData.Rows.Add(rowData)
            Next
            ' With dxs_DataOnly only rows are loaded, and the columns already defined on the
            ' grid's DataTable are kept, so the cell names above must match those column UIDs.
            grdProgressivi.DataTable.LoadSerializedXML(BoDataTableXmlSelect.dxs_DataOnly, tableData.Serialize)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString())
        End Try
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = FormUniqueID Then
            Try
                ' Menu 1283 (delete) is enabled only before the action, on a real grid row, and
                ' when the click is on the row header; any other right-click on this form disables
                ' it.
                If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdProgressivi AndAlso eventInfo.Row <> -1 AndAlso eventInfo.ColUID = UID_ColRowsHeader Then
                    CreaMenuContestuale()
                Else
                    RimuoviMenuContestuale()
                End If
            Catch ex As Exception
                ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString())
            End Try
        End If
    End Sub

    Private Sub CreaMenuContestuale()
        Form.EnableMenu("1283", True)
    End Sub

    Private Sub RimuoviMenuContestuale()
        Form.EnableMenu("1283", False)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Dim indice As Integer

        Try
            ' Menu events arrive for the whole application, so the delete is handled only when
            ' this form is the selected one and after the menu action has run.
            If Form.Selected AndAlso Not pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case "1283"
                        'elimina
                        indice = grdProgressivi.Rows.SelectedRows.Item(0, BoOrderType.ot_RowOrder)
                        If IsModificabile(indice) Then
                            ' The Id is read before Remove, because afterwards the index refers to
                            ' a different row or to none.
                            ListaEliminati.Add(grdProgressivi.DataTable.GetValue(UID_ColIdProgressivo, indice).ToString)
                            Form.Freeze(True)
                            Try
                                grdProgressivi.DataTable.Rows.Remove(indice)
                                If grdProgressivi.Rows.Count > 0 Then
                                    ' Clicking a cell in the last remaining row moves the
                                    ' selection off the removed row; this is skipped when the grid
                                    ' is now empty.
                                    DirectCast(grdProgressivi.Columns.Item(UID_ColCodRegistro), IGridColumn).Click(grdProgressivi.Rows.Count - 1, False, 0)
                                End If
                            Finally
                                Form.Freeze(False)
                            End Try
                            ' Update mode marks the form as changed, so the pending deletion is
                            ' applied through the OK button.
                            Form.Mode = BoFormMode.fm_UPDATE_MODE
                        Else
                            AddOn.StatusBarMsg("Eliminazione impossibile: esistono registri IVA successivi oppure è già stata stampata la liquidazione IVA.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                        End If
                        Exit Select
                End Select
            End If
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_KEY_DOWN
                        ' A key press in the PagFine column of a row the service reports as not
                        ' modifiable is cancelled by setting BubbleEvent to False, so the value
                        ' cannot be typed.
                        If pVal.ItemUID = UID_grdProgressivi AndAlso pVal.ColUID = UID_ColPagFine AndAlso pVal.Row <> -1 Then
                            If Not IsModificabile(pVal.Row) Then
                                BubbleEvent = False
                                AddOn.StatusBarMsg("Non è possibile modificare il progressivo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                                Exit Sub
                            End If
                        End If
                End Select
            Else
                Select Case pVal.EventType
                    Case BoEventTypes.et_VALIDATE
                        'grid registri
                        If pVal.ItemUID = UID_grdProgressivi AndAlso pVal.ItemChanged AndAlso IsModificabile(pVal.Row) Then
                            grdProgressivi.DataTable.SetValue(UID_ColModificato, pVal.Row, 1)
                        End If

                    Case BoEventTypes.et_ITEM_PRESSED
                        'ok
                        If pVal.ItemUID = UID_cmdOk Then
                            'salva
                            Manage_cmdOK_Click()
                        End If

                    Case BoEventTypes.et_FORM_RESIZE
                        grdProgressivi.AutoResizeColumns()

                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        RemoveHandlers()
                End Select
            End If
        End If
    End Sub

    Private Sub Manage_cmdOK_Click()
        ' When the check fails nothing is written, and the form returns to update mode so the user
        ' can correct the value and press OK again.
        If ControllaDati() Then
            Try
                Form.Freeze(True)
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                ' SetData after Salva shows what is now stored and resets every Modificato flag to
                ' 0, so rows are not sent again.
                Salva()
                SetData()
                AddOn.StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.Message)
            Finally
                Form.Freeze(False)
            End Try
        Else
            'tolgo la protezione del db
            Form.Mode = BoFormMode.fm_UPDATE_MODE
        End If
    End Sub

    ''' <summary>
    ''' Checks only flagged rows and stops at the first bad one: for example, PagInizio 10 with
    ''' PagFine 8 shows the error and returns False, while 10 with 10 passes.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        Dim Condizione As Boolean = True

        With grdProgressivi.DataTable
            For index = 0 To .Rows.Count - 1
                If CInt(.GetValue(UID_ColModificato, index)) = 1 Then
                    Dim PagIniz, PagFine As Integer

                    PagIniz = CInt(.GetValue(UID_ColPagInizio, index))
                    PagFine = CInt(.GetValue(UID_ColPagFine, index))

                    If (PagIniz > PagFine) Then
                        AddOn.StatusBarMsg("L'ultima pagina non può essere minore della prima.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                        Return False
                    End If
                End If
            Next
        End With

        Return Condizione
    End Function

    Private Sub Salva()
        Dim table = grdProgressivi.DataTable
        With table
            For index = 0 To .Rows.Count - 1
                ' Only PagFine is sent for a flagged row; changes to any other cell of that row
                ' are not written.
                If CInt(.GetValue(UID_ColModificato, index)) = 1 Then
                    Dim ID As String = .GetValue(UID_ColIdProgressivo, index).ToString()
                    Dim Pag_fine As Integer = CInt(.GetValue(UID_ColPagFine, index))

                    Servizi.ServiziRegistroIvaProgressivo.AggiornaPaginaFinale(ID, Pag_fine)
                End If
            Next
        End With

        'eliminazione dei progressivi in arrivo dalle colonne
        For Each Id As String In ListaEliminati
            Servizi.ServiziRegistroIvaProgressivo.Elimina(Id)
        Next
        ListaEliminati.Clear()
    End Sub

    Private Function IsModificabile(ByVal riga As Integer) As Boolean
        With grdProgressivi.DataTable
            ' The same service check, keyed by register code, year and period of the row, is used
            ' for deleting, key presses and change flagging.
            Return Servizi.ServiziRegistroIvaProgressivo.IsModificabile(.GetValue(UID_ColCodRegistro, riga), .GetValue(UID_ColAnno, riga), .GetValue(UID_ColPeriodo, riga))
        End With
    End Function

    Public Sub Close()
        ' Closing raises FORM_UNLOAD, which the item event handler uses to remove this form's
        ' filters and handlers.
        Form.Close()
    End Sub

End Class
