' Builds and runs the SAP Business One form that prints the VAT registers for a chosen year and
' period. The constructor creates the form from its XML resource, grabs the controls, registers
' event filters and handlers, and fills the combos. After that, one item-event handler drives
' everything. Picking a year or period reloads the grid of registers, and clicking the selection
' column header toggles every row. The OK button runs ControllaDati, which sets Definitivo and
' fills RegistriDaStampare. Stampa then reads both to build and show one report per register, and
' for a definitive print it records the page range.
Imports VELLANIA.Common.AddOn
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.BO

Partial Public Class frmRegistriIvaStampa

    ''' <summary>
    ''' Used as the form type at creation, as the key for adding and removing event filters, and in
    ''' the load error messages.
    ''' </summary>
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_REGISTRI_IVA_STAMPA
    Private Const UID_cboAnno As String = "cboAnno"
    Private Const UID_cboPeriodo As String = "cboPeriodo"
    Private Const UID_cboTipoData As String = "cboTipData"
    Private Const UID_cboProvvisorioDefinitivo As String = "cboProvDef"
    Private Const UID_grdRegistri As String = "grdRegistr"
    Private Const UID_cmdOk As String = "cmdOk"
    Private Const UID_ColSel As String = "Sel"
    Private Const UID_ColCodRegistro As String = "CodRegIva"
    Private Const UID_ColNomeRegistro As String = "DesRegIva"
    Private cboAnno As ComboBox
    Private cboPeriodo As ComboBox
    Private cboProvvisorioDefinitivo As ComboBox
    Private grdRegistri As Grid
    Private Form As Form
    ''' <summary>
    ''' Set from the created form and compared in the item-event handler, so events from other open
    ''' forms are ignored.
    ''' </summary>
    Private FormUniqueID As String
#Region "Initialization"
    'Definito in itializaion per risparmiare l'esecuzione di interrogazioni al db ogni volta se fatto in Stampa()
    Private RegistriDaStampare As New List(Of RegistroIvaDefinizione)
    ''' <summary>
    ''' Written by ControllaDati and read by Stampa and StampaRegistro, so ControllaDati must run
    ''' first on each OK press.
    ''' </summary>
    Private Definitivo As Boolean
    Private cboTipoData As ComboBox
    ''' <summary>
    ''' Stays empty until OK is first pressed. It is then shown on the status bar and passed to
    ''' LongRunningOperationHelper.StartHandle.
    ''' </summary>
    Private MsgOperazioneInCorso As String = ""

    ''' <summary>
    ''' Setup runs with the form frozen. A COMException with ErrorCode -10 is only logged. Any other
    ''' failure is logged and shown in a message box with the form type. Either way the form may be
    ''' left partly built.
    ''' </summary>
    Public Sub New()
        Try
            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
            ' Clears the status bar once setup has finished.
            StatusBarMsg("", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_None)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            If TypeOf ex Is System.Runtime.InteropServices.COMException Then
                Dim ex_com As System.Runtime.InteropServices.COMException = DirectCast(ex, System.Runtime.InteropServices.COMException)
                If Not ex_com.ErrorCode = -10 Then
                    sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
                End If
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim fcp As FormCreationParams
        fcp = sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = FORM_TYPE
        fcp.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.RegistriIvaStampa)
        ' The generated UID is the one later stored in FormUniqueID and used to filter events.
        fcp.UniqueID = AddOn.GenerateFormUID()
        Form = sboApp.Forms.AddEx(fcp)
    End Sub

    ''' <summary>
    ''' Does nothing when Form is Nothing, for example if the constructor failed before AddEx
    ''' returned.
    ''' </summary>
    Public Sub Show()
        If Me.Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    Private Sub SetForm()
        ' The control references must be set before LoadCombo fills the combos and before any
        ' handler uses the grid.
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
        LoadCombo()

        Form.EnableMenu("1282", False) 'Aggiungi
        Form.EnableMenu("1281", False) 'Trova

        '** Disabilita le impostazioni del form
        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        cboAnno = Form.Items.Item(UID_cboAnno).Specific
        cboPeriodo = Form.Items.Item(UID_cboPeriodo).Specific
        cboTipoData = Form.Items.Item(UID_cboTipoData).Specific
        cboProvvisorioDefinitivo = Form.Items.Item(UID_cboProvvisorioDefinitivo).Specific
        grdRegistri = Form.Items.Item(UID_grdRegistri).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

    Private Sub SetEventFilters()
        ' Subscribes to every event type for this form type. The handler then narrows events down
        ' by form UID and event type.
        AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

    ''' <summary>
    ''' Each year is added with the year as both value and description. The first year is selected
    ''' only when the list is non-empty. Periods depend on the configured VAT settlement mode, the
    ''' date type defaults to DataFattura, and the print mode defaults to provisional. No period is
    ''' selected here and SetData is not called, so the grid stays empty until the year or period
    ''' combo fires a selection.
    ''' </summary>
    Private Sub LoadCombo()
        Dim ani As IList(Of Integer) = ServiziStampeFiscali.GetAnniDichiarazione
        For Each anno As Integer In ani
            cboAnno.ValidValues.Add(anno, anno)
        Next
        If ani.Count > 0 Then cboAnno.Select(0, BoSearchKey.psk_Index)
        Dim pds As IEnumerable(Of PeriodoIva) = ServiziStampeFiscali.GetPeriodi(mdlMain.RingParams.LiquidazioneIVA.Modalita)
        For Each pd As PeriodoIva In pds
            cboPeriodo.ValidValues.Add(pd.CodPeriodo, pd.DesPeriodo)
        Next
        For Each tpdata As EnumTipoDataIVA In ServiziStampeFiscali.GetTipiData
            cboTipoData.ValidValues.Add(tpdata.GetCodice(), tpdata.GetDescrizione())
        Next
        cboTipoData.Select(EnumTipoDataIVA.DataFattura.GetCodice(), BoSearchKey.psk_ByValue)
        cboProvvisorioDefinitivo.ValidValues.Add("P", "Provvisorio")
        cboProvvisorioDefinitivo.ValidValues.Add("D", "Definitivo")
        cboProvvisorioDefinitivo.Select("P", BoSearchKey.psk_ByValue)
    End Sub

    ''' <summary>
    ''' Registers printable for the period are used only when both year and period are selected;
    ''' otherwise all non-obsolete registers are listed. Rows are sorted by code and start
    ''' unselected ("N"). They are loaded as data only, so the grid columns must already exist in
    ''' the form XML. On error the exception is logged and shown, and the grid keeps its previous
    ''' content.
    ''' </summary>
    Private Sub SetData()
        Try
            Dim regs As IList(Of RegistroIvaDefinizione)
            If cboAnno.Selected IsNot Nothing AndAlso cboPeriodo.Selected IsNot Nothing Then
                regs = ServiziRegistroIvaDefinizione.GetStampabiliPerPeriodo(cboAnno.Selected.Value, ServiziStampeFiscali.GetPeriodo(cboPeriodo.Selected.Value))
            Else
                regs = ServiziRegistroIvaDefinizione.GetAllNonObsoleti()
            End If
            regs = regs.OrderBy(Function(d) d.Codice).ToList
            Dim xmlGriglia As New B1DataTableStructure.DataTable
            For i As Integer = 0 To regs.Count - 1
                Dim row As New B1DataTableStructure.Row
                row.AddCell(UID_ColSel, "N")
                row.AddCell(UID_ColCodRegistro, regs(i).Codice)
                row.AddCell(UID_ColNomeRegistro, regs(i).Descrizione)
                xmlGriglia.Rows.Add(row)
            Next
            grdRegistri.DataTable.LoadSerializedXML(BoDataTableXmlSelect.dxs_DataOnly, xmlGriglia.Serialize)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString())
        End Try
    End Sub

#End Region

#Region "Event Management"

    ''' <summary>
    ''' Only after-action events of this form are handled, so BubbleEvent is never changed and
    ''' nothing is blocked.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If Not pVal.FormUID = FormUniqueID Then Exit Sub
        If pVal.BeforeAction Then Exit Sub
        Select Case pVal.EventType
            Case BoEventTypes.et_ITEM_PRESSED
                Select Case pVal.ItemUID
                    Case UID_grdRegistri
                        ' Row -1 is the column header, so only a header click on the selection
                        ' column toggles all rows; cell clicks are left to the grid.
                        If pVal.ColUID = UID_ColSel And pVal.Row = -1 Then
                            Manage_ColSel_Click()
                        End If
                    Case UID_cmdOk
                        Manage_cmdOK_Click()
                End Select
            Case BoEventTypes.et_COMBO_SELECT
                Select Case pVal.ItemUID
                    Case UID_cboAnno, UID_cboPeriodo
                        Manage_ComboPeriodoSelect()
                End Select
            Case BoEventTypes.et_FORM_RESIZE
                ' Resets the selection column to 23 pixels after every resize.
                grdRegistri.Columns.Item(UID_ColSel).Width = 23
            Case BoEventTypes.et_FORM_UNLOAD
                ' Unhooks filters and handlers so the closed form stops receiving application
                ' events.
                RemoveFilters()
                RemoveHandlers()
        End Select
    End Sub

    ''' <summary>
    ''' The first row decides the toggle. With rows Y,N,N everything becomes N; with N,Y everything
    ''' becomes Y. An empty grid makes no change.
    ''' </summary>
    Private Sub Manage_ColSel_Click()
        Dim selVal As Boolean = True
        Form.Freeze(True)
        With grdRegistri.DataTable
            If .Rows.Count > 0 AndAlso .GetValue(UID_ColSel, 0).ToString = "Y" Then selVal = False
        End With
        SelAllRegistri(selVal)
        Form.Freeze(False)
    End Sub

    Private Sub SelAllRegistri(ByVal sel As Boolean)
        Form.Freeze(True)
        With grdRegistri.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                ' Cells store the strings "Y"/"N", which ControllaDati and Manage_ColSel_Click
                ' compare against.
                .SetValue(UID_ColSel, i, (IIf(sel, "Y", "N")).ToString)
            Next
        End With
        Form.Freeze(False)
    End Sub

    ''' <summary>
    ''' Finally makes sure the form is unfrozen even if reloading the grid fails.
    ''' </summary>
    Private Sub Manage_ComboPeriodoSelect()
        Form.Freeze(True)
        Try
            SetData()
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Stampa runs only after validation succeeds. A ValidationException goes only to the status
    ''' bar, while other errors are also shown in a message box and logged. Finally unfreezes the
    ''' form even on paths that never froze it.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        Try
            If ControllaDati() Then
                Form.Freeze(True)
                MsgOperazioneInCorso = "Operazione in corso..."
                StatusBarMsg(MsgOperazioneInCorso, BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
                Stampa()
                StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If
        Catch ex2 As Servizi.ValidationException
            StatusBarMsg(ex2.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
        Catch ex3 As Exception
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex3.Message)
            ServiziLog.LogException(ex3)
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the combos in order and stops at the first missing one. It then rebuilds
    ''' RegistriDaStampare from the checked rows. An unknown register or a failed progressive check
    ''' returns False with a message, which can leave the list partly filled, but Stampa is not
    ''' reached in that case.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        If cboAnno.Selected Is Nothing Then
            StatusBarMsg("Selezionare l'anno.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ControllaDati = False
        ElseIf cboPeriodo.Selected Is Nothing Then
            StatusBarMsg("Selezionare il periodo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ControllaDati = False
        ElseIf cboTipoData.Selected Is Nothing Then
            StatusBarMsg("Selezionare il tipo di data.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ControllaDati = False
        ElseIf cboProvvisorioDefinitivo.Selected Is Nothing Then
            StatusBarMsg("Selezionare se provvisorio o definitivo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ControllaDati = False
        Else
            '----------------------------------------
            'Carica i registri selezionati
            '----------------------------------------
            If cboProvvisorioDefinitivo.Selected.Value = "D" Then
                Definitivo = True
            Else
                Definitivo = False
            End If
            Dim anno As Integer = cboAnno.Selected.Value
            Dim regs As List(Of RegistroIvaDefinizione) = RegistriDaStampare
            ' Clearing first keeps registers from an earlier OK press out of this print.
            regs.Clear()
            Dim selezionati As Boolean = False
            With grdRegistri.DataTable
                For i As Integer = 0 To .Rows.Count - 1
                    If .GetValue(UID_ColSel, i).ToString = "Y" Then
                        selezionati = True
                        ' Unknown codes come back as a RegistroIvaDefinizioneSconosciuto instance
                        ' rather than Nothing, so the type test is what detects them.
                        Dim reg As RegistroIvaDefinizione = ServiziRegistroIvaDefinizione.GetByKey(.GetValue(UID_ColCodRegistro, i).ToString)
                        If TypeOf reg Is RegistroIvaDefinizioneSconosciuto Then
                            StatusBarMsg("Registro non trovato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                            Return False
                        End If
                        'qui controllo se posso stampare il provvisorio o definitiovo
                        Dim messaggio As String = ""
                        ' Checks the register against the period code, year and print mode. On
                        ' failure the returned message is shown and validation stops.
                        If ServiziRegistriIva.ValidaProgressivoStampa(reg, cboPeriodo.Selected.Value, anno, Definitivo, messaggio) Then
                            regs.Add(reg)
                        Else
                            StatusBarMsg(messaggio, BoMessageTime.bmt_Medium, BoStatusBarMessageType.smt_Error)
                            Return False
                        End If
                    End If
                Next
                If Not selezionati Then
                    StatusBarMsg("Selezionare almeno un registro.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Return False
                End If
            End With
            Return True
        End If
    End Function

    Private Sub Stampa()
        ' Reads the combos again and relies on ControllaDati having confirmed they all have a
        ' selection.
        Dim periodo As PeriodoIva = ServiziStampeFiscali.GetPeriodo(cboPeriodo.Selected.Value)
        Dim nomePeriodo As String = cboPeriodo.Selected.Description
        Dim Anno As Integer = cboAnno.Selected.Value

        ' The date type is converted from the combo's current value code.
        Dim tipoData As EnumTipoDataIVA = EnumTipoDataIVAExtensions.CodiceToEnum(Nothing, cboTipoData.Value)
        Dim admin As SAPbobsCOM.AdminInfo = mdlMain.Company.GetCompanyService().GetAdminInfo()
        ' Declared once outside the loop and passed to GetReportRegistro, then to StampaRegistro
        ' as the starting page, so any value left after one register carries into the next call.
        Dim pag As Integer
        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Paired with StopHandle in the outer Finally, so the long-running indicator is stopped
        ' even when a register fails.
        UI.LongRunningOperationHelper.StartHandle(MsgOperazioneInCorso)
        Try
            For Each regItem In RegistriDaStampare
                rpt = Nothing
                Try
                    rpt = ServiziRegistriIva.GetReportRegistro(regItem, admin, Anno, periodo, Definitivo, tipoData, pag)
                    StampaRegistro(rpt, regItem.Codice, periodo.CodPeriodo, Anno, pag, regItem.Descrizione, nomePeriodo)
                Catch ex As Servizi.ValidationException
                    ' Rethrown unchanged so the caller shows its message on the status bar. Any
                    ' other error is wrapped with the register description. Either way, the
                    ' remaining registers are not printed.
                    Throw
                Catch ex As Exception
                    Throw New ApplicationException(String.Format("Errore durante la stampa di '{0}':{1}{2}", regItem.Descrizione, vbCrLf, ex.ToString), ex)
                Finally
                    ' The report is disposed here only in PDF preview mode; otherwise it is left
                    ' undisposed.
                    If mdlMain.RingParams.StampeFiscali.AnteprimaDiStampaInPDF AndAlso rpt IsNot Nothing Then
                        rpt.Dispose()
                    End If
                End Try
            Next
        Finally
            UI.LongRunningOperationHelper.StopHandle()
        End Try
    End Sub

    Private Sub StampaRegistro(rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal codRegistro As String, ByVal codicePeriodo As String, anno As Integer, paginaIniziale As Integer, descrizioneRegistro As String, nomePeriodo As String)
        Dim paginaFinale As Integer
        ' The file name is description_period name_year, with spaces kept as they are in the
        ' descriptions.
        Dim nomefile As String = String.Format("{0}_{1}_{2}", descrizioneRegistro, nomePeriodo, anno)
        UI.ServiziAnteprimaStampa.MostraReport(rpt, nomefile, mdlMain.RingParams.StampeFiscali.AnteprimaDiStampaInPDF)
        ' The final page is read from the preview service right after the report is shown, so it
        ' reflects this report's page count.
        paginaFinale = UI.ServiziAnteprimaStampa.TotalPages
        If Definitivo Then
            ' The page range is recorded only for definitive prints, after the report has been
            ' shown. A failure while showing therefore records nothing.
            ServiziRegistriIva.CreaProgressivoDefinitivo(codRegistro, codicePeriodo, anno, paginaIniziale, paginaFinale)
        End If
    End Sub


    ''' <summary>
    ''' Closing raises the unload event, which removes this form's filters and handlers.
    ''' </summary>
    Public Sub Close()
        Form.Close()
    End Sub

#End Region

End Class
