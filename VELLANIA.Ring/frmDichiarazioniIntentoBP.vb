' Loads the intent declarations of one business partner into an SAP Business One grid, lets the
' user add, edit and delete rows, and saves them through ServiziDichiarazioneIntentoBP. The
' constructor builds the form from an XML resource, binds the grid, registers the event filter and
' handlers, then fills the grid's DataTable. The item event handler reacts only to after-action
' events of this form instance. Edits, added rows and deletions stay in the DataTable until OK,
' when FormToEntity rebuilds entities from every row and Salva passes the whole list on. The
' suspend button instead writes a per-user unblock record at once, with no link to OK.
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi
Imports SAPbouiCOM

Partial Public Class frmDichiarazioniIntentoBP
    Private TABLE_NAME As String = "@BRABENEX_DICHINTBP2"
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_DICHIARAZIONI_INTENTO_BP
    Private UDO_ID As String = "BRABENEX_DichIntBp"

    #Region "Membri U.I."

    ''' <summary>
    ''' Item UIDs must match the ones in the form XML resource loaded by CreateForm.
    ''' </summary>
    Private Const UID_grdDichiarazioni As String = "3"

    Private Const UID_cmdOk As String = "cmdOk"
    Private Const UID_cmdNuovaDichiarazione As String = "5"
    Private Const UID_cmdEliminaDichiarazione As String = "4"
    Private Const UID_cmdSospendiBlocco As String = "6"

    ''' <summary>
    ''' Each column UID is used both as the grid column UniqueID (in SetData) and as the DataTable
    ''' column name (in SetValue/GetValue), so both must agree with the form XML.
    ''' </summary>
    Private Const UID_ColId As String = "ID"
    Private Const UID_ColNumero As String = "Numero"
    Private Const UID_ColAnno As String = "Anno"
    Private Const UID_ColData As String = "Data"
    Private Const UID_ColImporto As String = "ImportoCon"
    Private Const UID_ColNumProtRic1 As String = "NumPro1"
    Private Const UID_ColNumProtRic2 As String = "NumPro2"
    Private Const UID_ColDataRicezione As String = "DataRic"
    Private Const UID_ColNumeroProtInterno As String = "NumProInt"
    Private Const UID_ColDataProtInterno As String = "DataProInt"
    Private Const UID_ColAnnotazioni As String = "Annot"
    Private Const UID_ColImportoConsumato As String = "Consumo"
    Private Const UID_ColConsumoCalcolato As String = "Calcolato"

    Private grdDichiarazioni As SAPbouiCOM.Grid
    #End Region

    #Region "Inizializzazione form"
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private _CodiceBP As String

    ''' <summary>
    ''' The order matters: the form must exist before its UniqueID is stored for event matching, and
    ''' controls must be bound by SetForm before SetData writes into the grid. Freezing around setup
    ''' avoids redraws while rows are filled.
    ''' </summary>
    Public Sub New(codiceBP As String)
        _CodiceBP = codiceBP

        Try

            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            SetData(_CodiceBP)
            Form.Freeze(False)

            AddOn.StatusBarMsg("")

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso
                CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                ' SBO exception function canceled --> ignore
            Else
                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A freshly generated UniqueID lets several instances of the same form type, one per business
    ''' partner, be open together.
    ''' </summary>
    Private Sub CreateForm()
        Dim creationParams As SAPbouiCOM.FormCreationParams = CType(AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)


        creationParams.FormType = FORM_TYPE
        creationParams.XmlData = Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.DichiarazioniIntentoBP)
        creationParams.UniqueID = AddOn.GenerateFormUID()

        Form = AddOn.sboApp.Forms.AddEx(creationParams)

    End Sub

    ''' <summary>
    ''' Form stays Nothing if CreateForm failed in the constructor, so Show then does nothing.
    ''' </summary>
    Public Sub Show()
        If Form IsNot Nothing Then
            Common.UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Settings.Enabled = False turns off the form settings for this form; SetControls runs first
    ''' because later steps use grdDichiarazioni.
    ''' </summary>
    Private Sub SetForm()
        Form.Title = String.Format("Dichiarazioni d'intento (codice BP: {0})", _CodiceBP)
        Form.Settings.Enabled = False

        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
    End Sub

    Private Sub SetControls()
        grdDichiarazioni = CType(Form.Items.Item(UID_grdDichiarazioni).Specific, SAPbouiCOM.Grid)
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetEventFilters()
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE) ' Serve per ogni istanza della form con un certo codBP
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

    #End Region

    ''' <summary>
    ''' Replaces all grid rows with the declarations returned for the partner code. The column loop
    ''' finds the positions of the Anno, Data and ImportoCon columns, stored plus one because the
    ''' grid's cell settings count rows and columns from 1.
    ''' </summary>
    Protected Sub SetData(codiceBP As String)


        Try
            Dim dichiarazioni As IList(Of DichiarazioneIntentoBP) = ServiziDichiarazioneIntentoBP.GetByCodiceBP(codiceBP)

            'get indx colonna
            Dim colIndxAnno As Integer, colIndxData As Integer, colIndxImporto As Integer
            For i As Integer = 0 To grdDichiarazioni.Columns.Count - 1

                If grdDichiarazioni.Columns.Item(i).UniqueID = UID_ColAnno Then
                    colIndxAnno = i + 1
                End If

                If grdDichiarazioni.Columns.Item(i).UniqueID = UID_ColData Then
                    colIndxData = i + 1
                End If

                If grdDichiarazioni.Columns.Item(i).UniqueID = UID_ColImporto Then
                    colIndxImporto = i + 1
                End If

            Next

            Dim dt As SAPbouiCOM.DataTable
            dt = grdDichiarazioni.DataTable

            dt.Rows.Clear()
            ' Adds all rows in one call so SetValue can address them by index 0 to Count-1; with
            ' no declarations the table stays empty.
            dt.Rows.Add(dichiarazioni.Count)

            For i As Integer = 0 To dichiarazioni.Count - 1

                Dim d As DichiarazioneIntentoBP
                d = dichiarazioni(i)

                dt.SetValue(UID_ColId, i, d.Id)
                dt.SetValue(UID_ColNumero, i, d.Numero)
                dt.SetValue(UID_ColAnno, i, d.Anno)
                dt.SetValue(UID_ColData, i, d.Data)
                ' Amounts are stored as Double here and read back as Decimal in FormToEntity.
                dt.SetValue(UID_ColImporto, i, CType(d.Dati_ImportoFinoAConcorrenza, Double))
                dt.SetValue(UID_ColNumProtRic1, i, d.AgenziaEntrate_NumeroProtocolloRicezioneParte1)
                dt.SetValue(UID_ColNumProtRic2, i, d.AgenziaEntrate_NumeroProtocolloRicezioneParte2)
                ' The two nullable dates are written only when present, leaving the cell at its
                ' default otherwise.
                If d.AgenziaEntrate_DataRicezione IsNot Nothing Then dt.SetValue(UID_ColDataRicezione, i, d.AgenziaEntrate_DataRicezione)
                dt.SetValue(UID_ColNumeroProtInterno, i, d.ProtocolloInterno_Numero)
                If d.ProtocolloInterno_Data IsNot Nothing Then dt.SetValue(UID_ColDataProtInterno, i, d.ProtocolloInterno_Data)
                dt.SetValue(UID_ColAnnotazioni, i, d.Annotazioni)
                dt.SetValue(UID_ColImportoConsumato, i, CType(d.ImportoConsumato, Double))
                ' per ora uso un tinyInt, modificare nel caso diventi un SI/NO che non da dei problemi (le slq non mi permettono update per questo caso)
                dt.SetValue(UID_ColConsumoCalcolato, i, CInt(d.ConsumoCalcolato))

                ' se è già consumata non deve essere modificabile
                If d.ImportoConsumato > 0 Then
                    ' Row i of the DataTable is grid row i+1 for CommonSetting, e.g. the first
                    ' declaration (i = 0) locks cells in row 1.
                    grdDichiarazioni.CommonSetting.SetCellEditable(i + 1, colIndxAnno, False)
                    grdDichiarazioni.CommonSetting.SetCellEditable(i + 1, colIndxData, False)
                    grdDichiarazioni.CommonSetting.SetCellEditable(i + 1, colIndxImporto, False)
                End If

            Next

            dt = Nothing


        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    #Region "Gestione eventi"

    ''' <summary>
    ''' Only events of this form instance are handled, and only after SAP has processed them, so
    ''' BubbleEvent is never changed.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> FormUniqueID Then Exit Sub
        If pVal.BeforeAction = True Then Exit Sub

        Select Case pVal.EventType
            Case BoEventTypes.et_ITEM_PRESSED
                Select Case pVal.ItemUID
                    Case UID_cmdNuovaDichiarazione
                        NuovaDichiarazione()
                    Case UID_cmdEliminaDichiarazione
                        EliminaDichiarazione()
                    Case UID_cmdSospendiBlocco
                        SospendiBlocco()
                    Case UID_cmdOk
                        Manage_cmdOK_Click()
                    Case Else
                        Exit Sub
                End Select
            Case BoEventTypes.et_FORM_UNLOAD
                ' On unload the filter for this form type and the handlers are removed.
                RemoveFilters()
                RemoveHandlers()
        End Select

    End Sub

    ''' <summary>
    ''' Adds one blank row to the DataTable; it is saved only when OK is pressed.
    ''' </summary>
    Private Sub NuovaDichiarazione()
        grdDichiarazioni.DataTable.Rows.Add(1)
    End Sub

    Private Sub EliminaDichiarazione()
        ' Without a focused cell nothing is deleted. GetDataTableRowIndex maps the visible grid
        ' row to its DataTable row, which can differ when the grid is sorted.
        Dim cellFocus As SAPbouiCOM.CellPosition = grdDichiarazioni.GetCellFocus
        If cellFocus IsNot Nothing Then
            Dim rowId As Integer = grdDichiarazioni.GetDataTableRowIndex(cellFocus.rowIndex)

            ' se è gia consumata non la posso eliminare
            If CDbl(grdDichiarazioni.DataTable.GetValue(UID_ColImportoConsumato, rowId)) = 0 Then
                ' Removal affects only the DataTable; the row is simply missing from the list
                ' Salva sends on OK.
                grdDichiarazioni.DataTable.Rows.Remove(rowId)
            Else
                AddOn.StatusBarMsg("Non è possibile eliminare una dichiarazione che ha già un consumo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            End If
        End If
    End Sub

    Private Sub SospendiBlocco()

        ' MessageBox returns 1 for the first button, here "Si".
        If AddOn.sboApp.MessageBox("Si conferma la sospensione del blocco ?",, "Si", "No") = 1 Then
            Try
                AddOn.StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

                ' The unblock record ties the current user signature to this partner code and is
                ' created immediately through ServiziSblocchiPerUtente, whatever later happens to
                ' the grid.
                Dim sblocco As New SblocchiPerUtente
                sblocco.IdUtente = Company.UserSignature
                sblocco.CodiceBpDichiarazioneIntento = _CodiceBP
                ServiziSblocchiPerUtente.Crea(sblocco)

                AddOn.StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            Catch ex As Exception
                AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                AddOn.sboApp.MessageBox(ex.Message)
                Common.Servizi.ServiziLog.LogException(ex)
            End Try
        Else
            AddOn.StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
        End If

    End Sub

    ''' <summary>
    ''' Builds one entity per DataTable row, new rows included, converting each cell back to the
    ''' entity's type, the reverse of the conversions in SetData.
    ''' </summary>
    Private Function FormToEntity() As IList(Of DichiarazioneIntentoBP)
        Dim dichiarazioni As New List(Of DichiarazioneIntentoBP)

        For i As Integer = 0 To grdDichiarazioni.DataTable.Rows.Count - 1

            Dim d As New DichiarazioneIntentoBP

            With grdDichiarazioni.DataTable

                d.Id = CType(.GetValue(UID_ColId, i), String)
                d.Numero = CType(.GetValue(UID_ColNumero, i), String)
                d.Anno = CType(.GetValue(UID_ColAnno, i), Integer)
                d.Data = CType(.GetValue(UID_ColData, i), Date)
                d.Dati_ImportoFinoAConcorrenza = CType(.GetValue(UID_ColImporto, i), Decimal)
                d.AgenziaEntrate_NumeroProtocolloRicezioneParte1 = CType(.GetValue(UID_ColNumProtRic1, i), String)
                d.AgenziaEntrate_NumeroProtocolloRicezioneParte2 = CType(.GetValue(UID_ColNumProtRic2, i), Integer)
                ' Casting to Date? keeps the nullable type of the two optional dates.
                d.AgenziaEntrate_DataRicezione = CType(.GetValue(UID_ColDataRicezione, i), Date?)
                d.ProtocolloInterno_Numero = CType(.GetValue(UID_ColNumeroProtInterno, i), String)
                d.ProtocolloInterno_Data = CType(.GetValue(UID_ColDataProtInterno, i), Date?)
                d.Annotazioni = CType(.GetValue(UID_ColAnnotazioni, i), String)
                d.ImportoConsumato = CType(.GetValue(UID_ColImportoConsumato, i), Decimal)
                d.ConsumoCalcolato = CType(.GetValue(UID_ColConsumoCalcolato, i), Boolean)

            End With

            dichiarazioni.Add(d)

        Next

        Return dichiarazioni

    End Function

    ''' <summary>
    ''' The form closes only after Salva succeeds; on any exception it stays open with the user's
    ''' edits. A ValidationException is shown only in the status bar, other errors also in a message
    ''' box and the log.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()

        Try
            If ControllaDati() Then
                AddOn.StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

                Salva()
                AddOn.StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
                Close()
            End If
        Catch exVal As ValidationException
            AddOn.StatusBarMsg(exVal.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            AddOn.sboApp.MessageBox(ex.ToString)
            Common.Servizi.ServiziLog.LogException(ex)
        End Try
    End Sub
    #End Region
    ''' <summary>
    ''' Passes the partner code with the complete current list of rows to the service in one call.
    ''' </summary>
    Private Sub Salva()
        Dim Table As IList(Of DichiarazioneIntentoBP)

        Table = FormToEntity()
        ServiziDichiarazioneIntentoBP.Salva(_CodiceBP, Table)

    End Sub
    ''' <summary>
    ''' Gate used by Manage_cmdOK_Click before saving; it returns True, so saving always proceeds.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        Return True
    End Function
    Private Function ControllaDatiElimina() As Boolean

        Return True
    End Function
    Public Sub Close()
        Form.Close()
    End Sub

End Class
