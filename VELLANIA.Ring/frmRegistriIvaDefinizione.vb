' Drives a form for defining VAT registers: a header record in one user table and its numbering
' series as rows of a matrix bound to a child table. The constructor builds the form from an XML
' resource, and SetForm then wires controls, data bindings, event filters, handlers, record
' browsing and the fixed combo lists, in that order. The form data event validates before add,
' update and delete through ControllaDati and ControllaDatiElimina, cancelling the action on
' failure, and assigns a new code on add. Menu and load events keep the code box and the
' activation date box enabled or disabled according to the form mode.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi
Imports SAPbouiCOM

Partial Public Class frmRegistriIvaDefinizione

    ''' <summary>
    ''' Header table. Its Code, Name and U_ fields are bound to the edit controls in SetUDSAndBind,
    ''' and its record 0 receives the generated code on add.
    ''' </summary>
    Private TABLE_NAME As String = "@BRABENEX_REGIVADEF"
    ''' <summary>
    ''' Child table whose rows back the series matrix. NuovaSerie inserts into it, and the matrix
    ''' columns are bound to its U_Serie and U_SelRevCharge fields.
    ''' </summary>
    Private TABLE_NAME_SERIE As String = "@BRABENEX_REGIVASERIE"
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_REGISTRI_IVA_DEFINIZIONE
    Private UDO_ID As String = "BRABENEX_RegIvaDef" ' Codice UDO della definizione dei registri iva [Dev0024]


    ''' <summary>
    ''' Item and column UIDs must match the ones in the form XML resource, because SetControls and
    ''' the binding calls look items up by these strings.
    ''' </summary>
    Private Const UID_txtCodice As String = "txtCodice"
    Private Const UID_txtDescrizione As String = "txtDescriz"
    Private Const UID_txtReport As String = "txtReport"
    Private Const UID_txtUltimaPaginaPrec As String = "txtUltPagP"
    Private Const UID_cboTipoRegistro As String = "cboTipoReg"
    Private Const UID_cboCategoriaReverseCharge As String = "cboCatRC"
    Private Const UID_txtTestoAggiuntivoStampa As String = "21"
    Private Const UID_chkObsoleto As String = "23"
    Private Const UID_txtDataAttivazione As String = "1000001"
    Private Const UID_grdSerie As String = "grdSerie"
    Private Const UID_cmdNuovaSerie As String = "cmdNuovaSe"
    Private Const UID_cmdEliminaSerie As String = "cmdElimiSe"
    Private Const UID_cmdBrowse As String = "cmdBrowse"
    Private Const UID_ColSerie As String = "Serie"
    Private Const UID_ColSelRevCharge As String = "SelRevChar"

    Private txtCodice As EditText
    Private txtDescrizione As EditText
    Private txtReport As EditText
    Private txtUltimaPaginaPrec As EditText
    Private mtxSerie As Matrix
    Private cboTipoReg As SAPbouiCOM.ComboBox
    Private cboCategoriaReverseCharge As SAPbouiCOM.ComboBox
    Private chkObsoleto As SAPbouiCOM.CheckBox
    Private txtDataAttivazione As EditText

    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Cached at creation so the item and data event handlers can ignore events that belong to
    ''' other open forms.
    ''' </summary>
    Private FormUniqueID As String
    Public Sub New()
        Try
            Dim oFormCreationParams As FormCreationParams
            ' The form is created from the XML resource with adaptive font size, a freshly
            ' generated unique id, and the user object type, so data events carry this object.
            oFormCreationParams = AddOn.sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
            oFormCreationParams.FormType = FORM_TYPE
            oFormCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.RegistriIvaDefinizione)
            oFormCreationParams.UniqueID = AddOn.GenerateFormUID
            oFormCreationParams.ObjectType = UDO_ID
            Me.Form = AddOn.sboApp.Forms.AddEx(oFormCreationParams)
            ' Freezing the form while SetForm runs lets all the setup finish before the form is
            ' repainted.
            Me.Form.Freeze(True)
            FormUniqueID = Me.Form.UniqueID
            SetForm()
            Me.Form.Freeze(False)
        Catch ex As Exception
            ' Every failure is logged. A message box is shown unless the exception is a COM
            ' exception with error code -10. In that case the form stays Nothing, and Show then
            ' does nothing.
            ServiziLog.LogException(ex)
            If Not TypeOf ex Is Runtime.InteropServices.COMException OrElse DirectCast(ex, Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                AddOn.sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString}")
            End If
        End Try
    End Sub


    Public Sub Show()
        If Me.Form IsNot Nothing Then
            UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. SetControls must run first, because the combo loaders below use mtxSerie
    ''' and cboTipoReg, which it assigns.
    ''' </summary>
    Private Sub SetForm()
        Me.Form.EnableMenu("6913", False)
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        SetBrowser()
        CaricaComboTipoRegistro()
        CaricaComboSeries()
        CaricaComboSelezioneRevCharge()
    End Sub

    Private Sub SetControls()
        txtCodice = Me.Form.Items.Item(UID_txtCodice).Specific
        txtDescrizione = Me.Form.Items.Item(UID_txtDescrizione).Specific
        txtReport = Me.Form.Items.Item(UID_txtReport).Specific
        txtUltimaPaginaPrec = Me.Form.Items.Item(UID_txtUltimaPaginaPrec).Specific
        cboTipoReg = Me.Form.Items.Item(UID_cboTipoRegistro).Specific
        cboCategoriaReverseCharge = Me.Form.Items.Item(UID_cboCategoriaReverseCharge).Specific
        chkObsoleto = Me.Form.Items.Item(UID_chkObsoleto).Specific
        txtDataAttivazione = Me.Form.Items.Item(UID_txtDataAttivazione).Specific
        mtxSerie = Me.Form.Items.Item(UID_grdSerie).Specific
        ' The matrix columns are bound to the child table fields, so each matrix row reads and
        ' writes one record of the series data source.
        mtxSerie.Columns.Item(UID_ColSerie).DataBind.SetBound(True, TABLE_NAME_SERIE, "U_Serie")
        mtxSerie.Columns.Item(UID_ColSelRevCharge).DataBind.SetBound(True, TABLE_NAME_SERIE, "U_SelRevCharge")
    End Sub

    Private Sub SetUDSAndBind()
        AddOn.AddUDSAndBind(Me.Form, UID_txtCodice, TABLE_NAME, "Code")
        AddOn.AddUDSAndBind(Me.Form, UID_txtDescrizione, TABLE_NAME, "Name")
        AddOn.AddUDSAndBind(Me.Form, UID_txtReport, TABLE_NAME, "U_Report")
        AddOn.AddUDSAndBind(Me.Form, UID_txtUltimaPaginaPrec, TABLE_NAME, "U_UltPagPrec")
        AddOn.AddUDSAndBind(Me.Form, UID_cboTipoRegistro, TABLE_NAME, "U_Tipo")
        AddOn.AddUDSAndBind(Me.Form, UID_cboCategoriaReverseCharge, TABLE_NAME, "U_CatRevChargeLiqIva")
        AddOn.AddUDSAndBind(Me.Form, UID_txtTestoAggiuntivoStampa, TABLE_NAME, "U_TestoAggStampa")
        AddOn.AddUDSAndBind(Me.Form, UID_chkObsoleto, TABLE_NAME, "U_Obsoleto")
        AddOn.AddUDSAndBind(Me.Form, UID_txtDataAttivazione, TABLE_NAME, "U_DataAttivaz")
    End Sub

    Private Sub SetEventFilters()
        AddOn.AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Record navigation on the form is keyed on the code field.
    ''' </summary>
    Private Sub SetBrowser()
        Me.Form.DataBrowser.BrowseBy = UID_txtCodice
    End Sub

    Private Sub CaricaComboSeries()
        Dim oValidValues As ValidValues
        Dim oSeries As IList(Of VELLANIA.Common.BO.Series)

        oValidValues = Me.mtxSerie.Columns.Item(UID_ColSerie).ValidValues
        ' Each valid value stores the series number as a string, with the series name as its
        ' description. ControllaDati later reads both to detect duplicates.
        oSeries = ServiziSeries.GetAllDocumento
        For Each oSerie As VELLANIA.Common.BO.Series In oSeries
            oValidValues.Add(oSerie.Series.ToString, oSerie.Name)
        Next
    End Sub

    Private Sub CaricaComboSelezioneRevCharge()
        Dim cbo As SAPbouiCOM.Column = Me.mtxSerie.Columns.Item(UID_ColSelRevCharge)
        ' "S" is the only value SoloReverseChargeSerieSelezionato looks for. "B" has an empty
        ' description, so it shows as a blank choice.
        cbo.ValidValues.Add("B", "")
        cbo.ValidValues.Add("S", "Solo reverse charge")
    End Sub

    Private Sub CaricaComboTipoRegistro()
        cboTipoReg.ValidValues.Add("V", "Vendite")
        cboTipoReg.ValidValues.Add("A", "Acquisti")
        cboTipoReg.ValidValues.Add("I", "IntraCEE")
        cboTipoReg.ValidValues.Add("Y", "Reverse charge acquisti")
        cboTipoReg.ValidValues.Add("Z", "Reverse charge vendite")
    End Sub

    Private Sub AbilitaCasellaCodice(enable As Boolean)
        ' The form is selected first so that focus can be set on its items.
        If Not Me.Form.Selected Then Me.Form.Select()
        If enable Then
            Me.Form.Items.Item(UID_txtCodice).Enabled = True
            txtCodice.Active = True
        Else
            ' Focus is moved to the description first whenever the code box holds it, so the item
            ' being disabled is never the active one.
            If Me.Form.ActiveItem = UID_txtCodice Then
                Me.txtDescrizione.Active = True
            End If
            Me.Form.Items.Item(UID_txtCodice).Enabled = False
        End If
    End Sub

    Private Sub AbilitaCasellaDataAttivazione()
        ' In add and find mode the date is always editable. In OK mode,
        ' ServiziRegistroIvaDefinizione decides for the current code. In update mode the enabled
        ' state is left as it was.
        Select Case Me.Form.Mode
            Case BoFormMode.fm_ADD_MODE, BoFormMode.fm_FIND_MODE
                txtDataAttivazione.Item.Enabled = True
            Case BoFormMode.fm_UPDATE_MODE
            Case BoFormMode.fm_OK_MODE
                If Servizi.ServiziRegistroIvaDefinizione.IsDataAttivazioneModificabile(txtCodice.Value) Then
                    txtDataAttivazione.Item.Enabled = True
                Else
                    txtDataAttivazione.Item.Enabled = False
                End If
        End Select
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As MenuEvent, ByRef BubbleEvent As Boolean)
        ' Reacts only after the menu action has run, and only while this form is the selected one.
        If Not Me.Form.Selected OrElse pVal.BeforeAction Then Exit Sub
        Select Case pVal.MenuUID
            ' For this menu the code box is locked. For the two below it is unlocked and focused.
            ' In every case the activation date box is re-evaluated for the new mode.
            Case "1282"
                AbilitaCasellaCodice(False)
                AbilitaCasellaDataAttivazione()
            Case "1281", "1283"
                AbilitaCasellaCodice(True)
                AbilitaCasellaDataAttivazione()
        End Select
    End Sub

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only after-action events of this form instance are handled.
        If pVal.FormUID <> FormUniqueID OrElse pVal.BeforeAction Then Exit Sub
        Select Case pVal.EventType
            Case BoEventTypes.et_ITEM_PRESSED
                Select Case pVal.ItemUID
                    Case UID_cmdNuovaSerie
                        NuovaSerie()
                    Case UID_cmdEliminaSerie
                        EliminaSerie()
                    Case UID_cmdBrowse
                        Browse()
                End Select
            Case BoEventTypes.et_FORM_UNLOAD
                ' On unload, the event filters for the form type and the handlers are removed.
                Me.RemoveFilters()
                Me.RemoveHandlers()
        End Select
    End Sub

    ''' <summary>
    ''' Worked example: with 2 series records, InsertRecord(2) appends a third record, Offset
    ''' becomes 2, and AddRow(1) adds the matrix row that reads the record at that offset.
    ''' </summary>
    Private Sub NuovaSerie()
        Dim dtSerie As DBDataSource
        dtSerie = Me.Form.DataSources.DBDataSources.Item(TABLE_NAME_SERIE)
        dtSerie.InsertRecord(dtSerie.Size)
        dtSerie.Offset = dtSerie.Size - 1
        Me.mtxSerie.AddRow(1)
    End Sub

    Private Sub EliminaSerie()
        Dim rowNumber As Integer
        rowNumber = Me.mtxSerie.GetNextSelectedRow()
        If rowNumber <> -1 Then
            ' GetNextSelectedRow returns -1 when no row is selected, and in that case nothing is
            ' deleted.
            Me.mtxSerie.DeleteRow(rowNumber)

            'Forzo il ricalcolo della descrizione del registro, in base alle serie rimaste.
            Dim descr As String
            descr = Me.txtDescrizione.Value
            Me.txtDescrizione.Value = "."
            Me.txtDescrizione.Value = descr
        End If
    End Sub

    Private Sub Browse()
        Dim FileName As String = ""
        Using oFileName As New GetFileName
            oFileName.DefaultExt = "rpt"
            oFileName.Filter = "Crystal Reports (*.rpt)|*.rpt"
            oFileName.Title = "Indicare percorso e nome del report"
            oFileName.ShowDialog()
            FileName = oFileName.FileName
        End Using
        ' Cancelling the dialog leaves FileName empty, so the current report path is kept.
        If FileName <> "" Then Me.txtReport.Value = FileName
    End Sub

    ''' <summary>
    ''' Scans the 1-based matrix rows and returns True at the first row whose selection value is
    ''' "S", putting that row in riga. riga is -1 when no row matches.
    ''' </summary>
    Private Function SoloReverseChargeSerieSelezionato(ByRef riga As Integer) As Boolean
        Dim cells As Cells
        riga = -1
        cells = mtxSerie.Columns.Item(UID_ColSelRevCharge).Cells
        For index As Integer = 1 To mtxSerie.RowCount
            Dim cboSoloRevCharge As SAPbouiCOM.ComboBox = cells.Item(index).Specific
            If cboSoloRevCharge.Selected IsNot Nothing AndAlso cboSoloRevCharge.Selected.Value = "S" Then
                riga = index
                Return True
            End If
        Next
        Return False
    End Function

    Private Function ControllaDati() As Boolean
        Dim primaSerieConErrore As Integer
        Dim descrizioneSerie As String
        Dim dataAttivazione As DateTime?

        ' Checks run in a fixed order. The first failing check shows its message, focuses the
        ' offending control where it can, and returns False. Nothing after a failure is evaluated.
        If Me.cboTipoReg.Selected Is Nothing Then
            AddOn.sboApp.MessageBox("Indicare il tipo di registro.")
            Me.cboTipoReg.Active = True
            Return False
        End If

        Select Case Me.cboTipoReg.Selected.Value
            Case "Y", "Z"
                ' Tipo registro "Reverse charge acquisti o vendite" --> Categoria reverse charge deve essere indicata. 
                If Me.cboCategoriaReverseCharge.Selected Is Nothing OrElse
                    Me.cboCategoriaReverseCharge.Selected.Value = "N" Then
                    AddOn.sboApp.MessageBox("Indicare la categoria reverse charge per la liquidazione IVA.")
                    Me.cboCategoriaReverseCharge.Active = True
                    Return False
                End If
            Case "A", "V"
                ' Tipo registro Altro --> Categoria reverse charge deve non essere indicata.
                If Me.cboCategoriaReverseCharge.Selected IsNot Nothing AndAlso Me.cboCategoriaReverseCharge.Selected.Value <> "N" Then
                    Dim showErrore As Boolean = True
                    If Me.cboTipoReg.Selected.Value = "V" Then
                        'Il controllo avviene solo se nessuna delle serie è impostata su "Solo reverse charge"
                        If SoloReverseChargeSerieSelezionato(0) Then showErrore = False
                    End If
                    If showErrore Then
                        AddOn.sboApp.MessageBox("La categoria reverse charge per la liquidazione IVA non può essere impostata per questo tipo registro.")
                        Me.cboCategoriaReverseCharge.Active = True
                        Return False
                    End If
                End If
        End Select

        ' Combined with the check above, a V register that has a category set passes only if at
        ' least one series is marked "S". Any other type is rejected when any series is marked
        ' "S".
        If Me.cboTipoReg.Selected.Value <> "V" Then
            'Nessuna serie può essere impostata su "Solo reverse charge"
            If SoloReverseChargeSerieSelezionato(primaSerieConErrore) Then
                AddOn.sboApp.MessageBox("'Solo reverse charge' può essere impostato sulla serie solo per il tipo registro 'Vendite'.")
                Me.mtxSerie.SetCellFocus(primaSerieConErrore, 2)
                Return False
            End If
        End If

        ' When the text yields no date, the day and quarter checks are skipped. Otherwise, for
        ' example, a date on the 15th fails at once.
        dataAttivazione = AddOn.StringToNullableDate(Me.txtDataAttivazione.String)
        If dataAttivazione.HasValue Then
            If dataAttivazione.Value.Day <> 1 Then
                AddOn.sboApp.MessageBox("Il giorno della data di attivazione deve essere 1.")
                Me.txtDataAttivazione.Active = True
                Return False
            End If
            If mdlMain.RingParams.LiquidazioneIVA.Modalita = EnumModalitaIVA.Trimestrale Then
                ' The month must equal the starting month of one of the quarterly periods. For
                ' example, if those periods start in months 1, 4, 7 and 10, an activation in May
                ' is rejected.
                If Not (From p As PeriodoIva In Servizi.ServiziStampeFiscali.GetPeriodi(EnumModalitaIVA.Trimestrale) Select p.MeseInizio).Contains(dataAttivazione.Value.Month) Then
                    AddOn.sboApp.MessageBox("In caso di IVA trimestrale il mese della data di attivazione deve coincidere con l'inizio di un trimestre.")
                    Me.txtDataAttivazione.Active = True
                    Return False
                End If
            End If
        End If
        If Not String.IsNullOrWhiteSpace(Me.txtCodice.Value) Then
            ' Only a code that already exists as a saved register is compared. An unknown-register
            ' result means there is nothing stored to compare against.
            Dim registro = Servizi.ServiziRegistroIvaDefinizione.GetByKey(Me.txtCodice.Value)
            If Not TypeOf registro Is RegistroIvaDefinizioneSconosciuto Then
                ' GetValueOrDefault makes an empty date on both sides compare equal. Clearing a
                ' stored date, or setting one where none was stored, counts as a change.
                If dataAttivazione.GetValueOrDefault <> registro.DataAttivazione.GetValueOrDefault Then
                    If Not Servizi.ServiziRegistroIvaDefinizione.IsDataAttivazioneModificabile(Me.txtCodice.Value) Then
                        AddOn.sboApp.MessageBox("Non è possibile modificare la data di attivazione se il registro è già stato stampato in definitivo.")
                        Return False
                    End If
                End If
            End If
        End If

        Dim listaSerie As New List(Of (IdSerie As String, Descrizione As String))
        Dim cells As Cells
        cells = mtxSerie.Columns.Item(UID_ColSerie).Cells
        For index As Integer = 1 To mtxSerie.RowCount
            Dim cboSerie As SAPbouiCOM.ComboBox = cells.Item(index).Specific
            ' Every matrix row must have a series chosen. The first empty row, counted from 1,
            ' stops validation with its row number in the message.
            If cboSerie.Selected Is Nothing Then
                AddOn.sboApp.MessageBox($"Serie di numerazione, riga {index}: indicare una serie di numerazione.")
                Return False
            Else
                listaSerie.Add((cboSerie.Selected.Value, cboSerie.Selected.Description))
            End If
        Next

        'Cerco serie ripetute
        Dim serieRipetute = From Serie In listaSerie
                            Group By Serie.IdSerie, Serie.Descrizione
                       Into Conta = Count()
                            Where Conta > 1
        ' Only the first duplicate group is reported. For example, the same series chosen in rows
        ' 1 and 3 gives a count of 2 and fails.
        For Each serieRipetuta In serieRipetute
            AddOn.sboApp.MessageBox($"La serie di numerazione {serieRipetuta.Descrizione } è presente {serieRipetuta.Conta} volte nella definizione.")
            Return False
        Next

        ' An empty report path is accepted. A non-empty one must point to an existing file.
        If Me.txtReport.Value <> "" AndAlso Not System.IO.File.Exists(Me.txtReport.Value) Then
            AddOn.sboApp.MessageBox("Report mancante o inesistente.")
            Me.txtReport.Active = True
            Return False
        End If

        Return True
    End Function

    Private Function ControllaDatiElimina() As Boolean
        ' Deletion is allowed only when GetLast returns the unknown-progressive object for this
        ' code, meaning no progressive is recorded for the register.
        If Not TypeOf Servizi.ServiziRegistroIvaProgressivo.GetLast(Me.txtCodice.Value) Is RegistroIvaProgressivoSconosciuto Then
            AddOn.sboApp.MessageBox("Eliminazione impossibile: esistono progressivi associati al registro.")
            Return False
        End If
        Return True
    End Function

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID <> FormUniqueID Then Exit Sub
        ' Before-action validation failures set BubbleEvent to False, which cancels the add,
        ' update or delete.
        If BusinessObjectInfo.BeforeAction Then
            Dim newCode As String
            Select Case BusinessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                    If Not ControllaDati() Then
                        BubbleEvent = False
                        Exit Sub
                    End If
                    ' The new code is taken only after validation passes. It is written to the
                    ' text box and into record 0 of the header data source, so the record that is
                    ' saved carries the same code.
                    newCode = VELLANIA.Common.DAL.UserTableDM.GetNextCodice(TABLE_NAME)
                    txtCodice.Value = newCode
                    Me.Form.DataSources.DBDataSources.Item(TABLE_NAME).SetValue("Code", 0, txtCodice.Value)
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                    If Not ControllaDati() Then
                        BubbleEvent = False
                        Exit Sub
                    End If
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                    If Not ControllaDatiElimina() Then
                        BubbleEvent = False
                        Exit Sub
                    End If
            End Select
        Else
            Select Case BusinessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    ' After a record is loaded, the code box is locked and the activation date
                    ' editability is recomputed for that code.
                    AbilitaCasellaCodice(False)
                    AbilitaCasellaDataAttivazione()
            End Select
        End If
    End Sub

    Public Sub Close()
        Me.Form.Close()
    End Sub
End Class
