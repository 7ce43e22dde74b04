' Computes, saves, prints and reprints a group VAT settlement for a chosen year and period, with
' the debit and credit VAT of each company in a matrix. The constructor builds the form from a
' resource, binds the header fields and the company data source, fills the year and period combos
' and opens in add mode. In add mode, once both year and period are chosen,
' ServiziLiquidazioneIvaDiGruppo computes the entity kept in LiqIvaGrp, and EntityToForm copies it
' into the bound fields and the matrix. An add is checked before saving and printed after saving;
' update, load and the print menu work from the saved record fetched by its code. LiqIvaGrp is the
' state all handlers share: it is set by a calculation, a load or a reprint, and cleared after a
' delete.
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi

Partial Public Class frmLiquidazioneIvaDiGruppo
    Inherits B1BaseUserForm


#Region "Constructors And Initializers"

    ''' <summary>
    ''' If any setup step throws, the error text is shown and a form that was already created is
    ''' closed, so a half-configured form is never left open.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try


            CreateForm(FORM_TYPE_LIQUIDAZIONE_IVA_DI_GRUPPO, My.Resources.LiquidazioneIvaDiGruppo, SAPbouiCOM.BoFormModality.fm_None, CODICE_UDO)

            ' Redraw stays frozen while SetForm configures the items; on an exception the
            ' Freeze(False) below is skipped and the catch closes the form instead.
            Me.Form.Freeze(True)

            SetForm()

            ' An empty message clears whatever text the status bar still holds.
            StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

            Me.Form.Freeze(False)

        Catch ex As Exception
            sboApp.MessageBox($"Errore durante il caricamento della form {FORM_TYPE_LIQUIDAZIONE_IVA_DI_GRUPPO}: {ex.ToString()}")

            If (Me.Form IsNot Nothing) Then
                Me.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Order matters: SetControls stores the combo fields that LoadCombos fills, and the matrix
    ''' columns are bound before any data is loaded into them. Add mode is set last so the form
    ''' opens ready for a new record.
    ''' </summary>
    Private Sub SetForm()
        Me.Form.EnableMenu("6913", False)      '|F3| Trova
        Me.Form.EnableMenu("4870", False)      '|F8| Proprietà Avanzate
        Me.Form.Settings.Enabled = False       '|CTRL + F3| Permetti ricerca nuovi elementi

        SetUDSAndBind()
        SetControls()
        SetLabelsTextStyle()
        SetBrowser()
        LoadCombos()

        ' Add mode is the only mode in which a combo selection starts a calculation, see
        ' AfterItemAction.
        Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE
    End Sub

    ''' <summary>
    ''' Stores the combo and matrix objects in fields that the later handlers use. The code field
    ''' stays hidden even though it is the browse key and receives the Id when a record is added.
    ''' </summary>
    Private Sub SetControls()

        With Me.Form.Items
            Me.cboAnno = CType(.Item(UID_cboAnno).Specific, SAPbouiCOM.ComboBox)
            Me.cboPeriodo = CType(.Item(UID_cboPeriodo).Specific, SAPbouiCOM.ComboBox)

            Me.mtxSocieta = CType(.Item(UID_mtxSocieta).Specific, SAPbouiCOM.Matrix)

            .Item(UID_txtCode).Visible = False
            .Item(UID_lblInvisibili).Visible = False
        End With

        SetMtxSocietaColumns()

    End Sub

    ''' <summary>
    ''' Binds the matrix columns to the company table fields that LoadMatrixSocietaFromEntity fills.
    ''' The database name column is hidden, but EvidenziaSocietaConLiquidazioneNonPresente still
    ''' reads it to match each row to a company of the entity.
    ''' </summary>
    Private Sub SetMtxSocietaColumns()
        With Me.mtxSocieta.Columns
            .Item(UID_colNomeDb).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_SOC_NomeDB)
            .Item(UID_colRagioneSociale).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_SOC_RagioneSociale)
            .Item(UID_colIvaDebito).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_SOC_IvaDebito)
            .Item(UID_colIvaCredito).DataBind.SetBound(True, TABLE_NAME_SOCIETA, UDF_SOC_IvaCredito)
            .Item(UID_colNomeDb).Visible = False
        End With
    End Sub

    Private Sub SetLabelsTextStyle()
        With Me.Form.Items
            .Item(UID_lblPeriodo).TextStyle = 4
            .Item(UID_lblSocieta).TextStyle = 4
            .Item(UID_lblInfoPagamento).TextStyle = 4
            .Item(UID_lblPagine).TextStyle = 4
            .Item(UID_lblDebito).TextStyle = 4
            .Item(UID_lblCredito).TextStyle = 4
        End With
    End Sub

    ''' <summary>
    ''' Each item is bound to a column of TABLE_NAME; the same table and item UID pairs are later
    ''' passed to AddOn.SetUdsDbValue and GetUdsDbValue to write and read the values.
    ''' </summary>
    Private Sub SetUDSAndBind()

        AddUDSAndBind(Me.Form, UID_txtCode, TABLE_NAME, "Code")
        AddUDSAndBind(Me.Form, UID_cboAnno, TABLE_NAME, UDF_Anno)
        AddUDSAndBind(Me.Form, UID_cboPeriodo, TABLE_NAME, UDF_Periodo)
        AddUDSAndBind(Me.Form, UID_txtPaginaIniziale, TABLE_NAME, UDF_PaginaInizio)
        AddUDSAndBind(Me.Form, UID_txtPaginaFinale, TABLE_NAME, UDF_PaginaFine)
        AddUDSAndBind(Me.Form, UID_txtCreditoPeriodoPrec, TABLE_NAME, UDF_PeriodoPrecCredito)
        AddUDSAndBind(Me.Form, UID_txtCreditoAnnoPrec, TABLE_NAME, UDF_AnnoPrecCredito)
        AddUDSAndBind(Me.Form, UID_txtSommaDebitoSocieta, TABLE_NAME, UDF_SommaDebitoSocieta)
        AddUDSAndBind(Me.Form, UID_txtSommaCreditoSocieta, TABLE_NAME, UDF_SommaCreditoSocieta)
        AddUDSAndBind(Me.Form, UID_txtTotSommaDebito, TABLE_NAME, UDF_TotaleSommaDebito)
        AddUDSAndBind(Me.Form, UID_txtTotSommaCredito, TABLE_NAME, UDF_TotaleSommaCredito)
        AddUDSAndBind(Me.Form, UID_txtTotaleImpostaDebito, TABLE_NAME, UDF_TotaleImpostaDebito)
        AddUDSAndBind(Me.Form, UID_txtTotaleImpostaCredito, TABLE_NAME, UDF_TotaleImpostaCredito)
        AddUDSAndBind(Me.Form, UID_txtImportoPagato, TABLE_NAME, UDF_ImportoPagato)
        AddUDSAndBind(Me.Form, UID_txtDataPagamento, TABLE_NAME, UDF_DataPagamento)
        AddUDSAndBind(Me.Form, UID_txtMotivoPagamento, TABLE_NAME, UDF_MotivoPagamento)
        AddUDSAndBind(Me.Form, UID_txtUfficioImposte, TABLE_NAME, UDF_UfficioImposte)
        AddUDSAndBind(Me.Form, UID_txtModalitaPagamento, TABLE_NAME, UDF_ModalitaPagamento)

        ' The company data source must already exist in the form resource; it is kept for
        ' LoadMatrixSocietaFromEntity.
        Me.DbDsSocieta = Me.Form.DataSources.DBDataSources.Item(TABLE_NAME_SOCIETA)
    End Sub


    Private Sub SetBrowser()
        ' Records are browsed by the hidden code field, which AssegnaId fills just before an add.
        Me.Form.DataBrowser.BrowseBy = UID_txtCode
    End Sub

    Private Sub LoadCombos()
        LoadComboAnno()
        LoadComboPeriodo()
    End Sub

    ''' <summary>
    ''' Each year is used as both value and description, so the selected value converts straight to
    ''' the Integer year with CInt.
    ''' </summary>
    Private Sub LoadComboAnno()
        With cboAnno.ValidValues
            For Each mese As Integer In ServiziStampeFiscali.GetAnniDichiarazione()
                .Add(mese, mese)
            Next
        End With
    End Sub

    Private Sub LoadComboPeriodo()
        With cboPeriodo.ValidValues
            ' Periods come from the configured settlement mode; the code is stored as the value
            ' and the description is what the user sees.
            For Each periodo As PeriodoIva In ServiziStampeFiscali.GetPeriodi(mdlMain.RingParams.LiquidazioneIVA.Modalita, EnumModalitaIva.Entrambe)
                .Add(periodo.CodPeriodo, periodo.DesPeriodo)
            Next
        End With
    End Sub

#End Region


#Region "Events Items Handlers"

    ''' <summary>
    ''' Either combo triggers the handler, but Manage_ComboPeriodoSelect does nothing until both
    ''' have a selection. Outside add mode nothing is recalculated, so a loaded record keeps its
    ''' saved figures.
    ''' </summary>
    Private Sub frmLiquidazioneIvaDiGruppo_AfterItemAction(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles Me.AfterItemAction
        Try
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                    If Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
                        Select Case pVal.ItemUID
                            Case UID_cboAnno, UID_cboPeriodo
                                Manage_ComboPeriodoSelect()
                        End Select
                    End If
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

#End Region


#Region "Events Menu Event Handlers"

    Private Sub frmLiquidazioneIvaDiGruppo_BeforeMenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef bubbleEvent As Boolean) Handles Me.BeforeMenuClick
        Try
            Select Case pVal.MenuUID
                Case "519" 'stampa
                    ' The standard print is cancelled and replaced by a reprint of the saved
                    ' record.
                    bubbleEvent = False
                    Manage_Stampa(True)
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    Private Sub frmLiquidazioneIvaDiGruppo_AfterMenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent) Handles Me.AfterMenuClick
        Try
            Select Case pVal.MenuUID
                ' After either of these two menus, year and period can be chosen again and the
                ' final page is locked.
                Case "1282", "1281"
                    AbilitaCampiNuovoCerca()
            End Select
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try

    End Sub

#End Region


#Region "Form Event Handlers"

    ''' <summary>
    ''' Before an add the data is checked; only then is an Id assigned to the entity and written
    ''' into the code field, so the record is saved under that key. If the check fails, bubbleEvent
    ''' is set to False and the add is cancelled.
    ''' </summary>
    Private Sub frmLiquidazioneIvaDiGruppo_BeforeFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef bubbleEvent As Boolean) Handles Me.BeforeFormDataEvent
        Try
            Select Case businessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                    'nuova liquidazione iva di gruppo
                    If Me.Form.Mode = SAPbouiCOM.BoFormMode.fm_ADD_MODE Then
                        If ControllaDatiNuovo() Then
                            ServiziLiquidazioneIvaDiGruppo.AssegnaId(Me.LiqIvaGrp)
                            AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCode, Me.LiqIvaGrp.Id)
                        Else
                            bubbleEvent = False
                        End If
                    End If

                ' A delete is cancelled whenever ValidaElimina refuses it, and its message is
                ' shown.
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                    'cancellazione della liquidazione iva di gruppo
                    If Not ControllaDatiElimina() Then
                        bubbleEvent = False
                    End If
            End Select

        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' After a load the entity is re-read by key, year and period are locked and companies without
    ''' a settlement are greyed. An add triggers the first print, which also records payment data
    ''' and the final page; an update triggers a reprint.
    ''' </summary>
    Private Sub frmLiquidazioneIvaDiGruppo_AfterFormDataEvent(ByRef businessObjectInfo As SAPbouiCOM.BusinessObjectInfo) Handles Me.AfterFormDataEvent
        Try
            Select Case businessObjectInfo.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                    'caricamento della liquidazione iva di gruppo richiesta
                    CaricaLiquidazioneDiGruppo()
                    AbilitaCampiModifica()
                    EvidenziaSocietaConLiquidazioneNonPresente()

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
                    'aggiunta della liquidazione iva di gruppo
                    Manage_Stampa(False)

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE
                    'aggiornamento della liquidazione iva di gruppo
                    Manage_Stampa(True)

                Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE
                    AbilitaCampiNuovoCerca()
                    ' With LiqIvaGrp cleared, ControllaDatiNuovo refuses a new add until a
                    ' calculation runs again.
                    Me.LiqIvaGrp = Nothing

            End Select

        Catch ex As Exception
            ' Errors are logged and shown here and not rethrown, because the data operation has
            ' already completed.
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub
#End Region


#Region "Manage Methods"

    ''' <summary>
    ''' The Finally unfreezes the form on every path. An exception rethrown by
    ''' CalcolaNuovaLiquidazioneDiGruppo ends up here and is shown with its full text.
    ''' </summary>
    Private Sub Manage_ComboPeriodoSelect()

        Try
            If cboAnno.Selected IsNot Nothing AndAlso cboPeriodo.Selected IsNot Nothing Then

                Me.Form.Freeze(True)
                StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                CalcolaNuovaLiquidazioneDiGruppo()

                StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString())
        Finally
            Me.Form.Freeze(False)
        End Try

    End Sub


    ''' <summary>
    ''' If the calculation fails, LiqIvaGrp is replaced by an empty entity holding only year and
    ''' period, and that entity is shown, which clears amounts and rows from an earlier calculation.
    ''' The exception is then rethrown for the caller to report. This fallback is a plain
    ''' LiquidazioneIvaDiGruppo, so ControllaDatiNuovo leaves the decision on it to Valida.
    ''' </summary>
    Private Sub CalcolaNuovaLiquidazioneDiGruppo()
        Try
            Me.LiqIvaGrp = ServiziLiquidazioneIvaDiGruppo.CalcolaLiquidazioneIvaDiGruppo(
                        cboPeriodo.Selected.Value,
                        CInt(cboAnno.Selected.Value)
                        )

            EntityToForm()
        Catch ex As Exception
            Me.LiqIvaGrp = New LiquidazioneIvaDiGruppo() With {
                .Anno = CInt(Me.cboAnno.Selected.Value),
                .Periodo = Me.cboPeriodo.Selected.Value
            }

            EntityToForm()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies header, matrix and totals from LiqIvaGrp into the form. Greying comes last because it
    ''' reads the matrix rows that LoadMatrixSocietaFromEntity has just loaded.
    ''' </summary>
    Private Sub EntityToForm()

        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_cboAnno, Me.LiqIvaGrp.Anno)
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_cboPeriodo, Me.LiqIvaGrp.Periodo)

        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtPaginaIniziale, LiqIvaGrp.PaginaIniziale.ToString())
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtPaginaFinale, LiqIvaGrp.PaginaFinale.ToString())

        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCreditoPeriodoPrec, AddOn.DecimalToUdsString(LiqIvaGrp.PeriodoPrecedenteCredito))
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCreditoAnnoPrec, AddOn.DecimalToUdsString(LiqIvaGrp.AnnoPrecedenteCredito))

        LoadMatrixSocietaFromEntity()

        TotaliFromEntityToForm()

        EvidenziaSocietaConLiquidazioneNonPresente()
    End Sub

    Private Sub TotaliFromEntityToForm()

        ' Amounts go through DecimalToUdsString before being written, as for all decimal fields of
        ' this form.
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtSommaDebitoSocieta, AddOn.DecimalToUdsString(LiqIvaGrp.SommaDebitoSocieta))
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtSommaCreditoSocieta, AddOn.DecimalToUdsString(LiqIvaGrp.SommaCreditoSocieta))

        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtTotSommaDebito, AddOn.DecimalToUdsString(Me.LiqIvaGrp.TotaleSommaDebito))
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtTotSommaCredito, AddOn.DecimalToUdsString(Me.LiqIvaGrp.TotaleSommaCredito))

        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtTotaleImpostaDebito, AddOn.DecimalToUdsString(Me.LiqIvaGrp.TotaleImpostaDebito))
        AddOn.SetUdsDbValue(Me.Form, TABLE_NAME, UID_txtTotaleImpostaCredito, AddOn.DecimalToUdsString(Me.LiqIvaGrp.TotaleImpostaCredito))

    End Sub

    ''' <summary>
    ''' Rebuilds the data source from scratch with one record per company, at indexes 0, 1, 2 and so
    ''' on. An empty company list leaves an empty matrix. LoadFromDataSource pushes the records to
    ''' the matrix; without it the matrix would keep showing its earlier rows.
    ''' </summary>
    Private Sub LoadMatrixSocietaFromEntity()
        Me.DbDsSocieta.Clear()

        Dim riga As Integer = 0
        For Each societa In Me.LiqIvaGrp.ElencoSocieta
            Me.DbDsSocieta.InsertRecord(riga)

            Me.DbDsSocieta.Offset = riga
            Me.DbDsSocieta.SetValue(UDF_SOC_NomeDB, riga, societa.NomeDatabase)
            Me.DbDsSocieta.SetValue(UDF_SOC_RagioneSociale, riga, societa.RagioneSociale)
            Me.DbDsSocieta.SetValue(UDF_SOC_IvaDebito, riga, AddOn.DecimalToUdsString(societa.ImportoIvaDebito))
            Me.DbDsSocieta.SetValue(UDF_SOC_IvaCredito, riga, AddOn.DecimalToUdsString(societa.ImportoIvaCredito))

            riga += 1
        Next

        Me.mtxSocieta.LoadFromDataSource()
    End Sub

    ''' <summary>
    ''' Only the payment fields are read back from the form; the computed amounts and pages stay as
    ''' they are in the entity.
    ''' </summary>
    Private Sub DatiPagamentoFromFormToEntity()

        Me.LiqIvaGrp.ImportoPagato = AddOn.UdsStringToDecimal(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtImportoPagato))

        Dim dataPag As String = AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtDataPagamento)

        ' A blank date field becomes Nothing rather than being parsed.
        If String.IsNullOrWhiteSpace(dataPag) Then
            Me.LiqIvaGrp.DataPagamento = Nothing
        Else
            Me.LiqIvaGrp.DataPagamento = AddOn.StringToDate(dataPag)
        End If

        Me.LiqIvaGrp.MotivoPagamento = AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtMotivoPagamento)
        Me.LiqIvaGrp.UfficioImposte = AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtUfficioImposte)
        Me.LiqIvaGrp.ModalitaPagamento = AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtModalitaPagamento)

    End Sub

    ''' <summary>
    ''' Matrix rows are numbered from 1. Each row's hidden database name is matched to the first
    ''' company with the same NomeDatabase, and the row is greyed when that company has no
    ''' settlement. All other rows, including rows with no match, get -1, so every pass sets the
    ''' colour of every row.
    ''' </summary>
    Private Sub EvidenziaSocietaConLiquidazioneNonPresente()

        Dim coloreGrigio As Integer = ColorTranslator.ToWin32(Color.DarkGray)

        With Me.mtxSocieta.Columns

            For riga As Integer = 1 To Me.mtxSocieta.RowCount
                Dim nomeDb As String = CType(.Item(UID_colNomeDb).Cells.Item(riga).Specific, SAPbouiCOM.EditText).Value
                Dim societa As LiquidazioneIvaDiGruppo.Societa = Me.LiqIvaGrp.ElencoSocieta.FirstOrDefault(Function(s) s.NomeDatabase = nomeDb)

                If societa IsNot Nothing AndAlso
                    Not societa.LiquidazioneIvaPresente Then

                    Me.mtxSocieta.CommonSetting.SetRowBackColor(riga, coloreGrigio)
                Else

                    Me.mtxSocieta.CommonSetting.SetRowBackColor(riga, -1)
                End If

            Next

        End With

    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure with its message: year, then period,
    ''' then a calculated entity, then the rules in Valida, which fills msg.
    ''' </summary>
    Private Function ControllaDatiNuovo() As Boolean

        If Me.cboAnno.Selected Is Nothing Then
            sboApp.MessageBox("Selezionare l'anno.")
            Return False
        End If

        If Me.cboPeriodo.Selected Is Nothing Then
            sboApp.MessageBox("Selezionare il periodo.")
            Return False
        End If

        ' Only a missing entity or a LiquidazioneIvaDiGruppoSconosciuta is refused at this step.
        If Me.LiqIvaGrp Is Nothing OrElse TypeOf Me.LiqIvaGrp Is LiquidazioneIvaDiGruppoSconosciuta Then
            sboApp.MessageBox("Il calcolo della liquidazione IVA di gruppo non è stato effettuato o non è andato a buon fine.")
            Return False
        End If

        Dim msg As String = ""
        If Not ServiziLiquidazioneIvaDiGruppo.Valida(Me.LiqIvaGrp, True, msg) Then
            sboApp.MessageBox(msg)
            Return False
        End If

        Return True
    End Function

    Private Function ControllaDatiElimina() As Boolean

        Dim msg As String = ""
        If Not ServiziLiquidazioneIvaDiGruppo.ValidaElimina(Me.LiqIvaGrp, msg) Then
            sboApp.MessageBox(msg)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The key is read from the bound code field, which holds the code of the record just loaded.
    ''' </summary>
    Private Sub CaricaLiquidazioneDiGruppo()
        Me.LiqIvaGrp = ServiziLiquidazioneIvaDiGruppo.GetByKey(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCode))
    End Sub

    ''' <summary>
    ''' With ristampa True the saved record is fetched again so the print matches the database; with
    ''' False the entity in memory is printed, after the payment fields have been copied into it
    ''' from the form.
    ''' </summary>
    Private Sub Manage_Stampa(ristampa As Boolean)
        Try

            Me.Form.Freeze(True)
            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            If ristampa Then
                Me.LiqIvaGrp = ServiziLiquidazioneIvaDiGruppo.GetByKey(AddOn.GetUdsDbValue(Me.Form, TABLE_NAME, UID_txtCode))
            Else
                DatiPagamentoFromFormToEntity()
            End If

            Stampa(ristampa)

            StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Any error is wrapped in an ApplicationException with the full text of the original, which
    ''' Manage_Stampa then logs and shows.
    ''' </summary>
    Private Sub Stampa(ristampa As Boolean)

        Try
            Dim rpt As ReportDocument

            rpt = ServiziLiquidazioneIvaDiGruppo.GetReport(LiqIvaGrp)

            StampaLiquidazione(rpt, ristampa, "Liquidazione IVA di gruppo")

        Catch ex As Exception
            Throw New ApplicationException("Errore durante la stampa: " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' The page count is read after the preview. Only the first print, not a reprint, stores it as
    ''' the final page through AggiornaPaginaFinale.
    ''' </summary>
    Private Sub StampaLiquidazione(rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ristampa As Boolean, titolo As String)
        UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo, mdlMain.RingParams.StampeFiscali.AnteprimaDiStampaInPDF)

        Dim totPag As Integer = UI.ServiziAnteprimaStampa.TotalPages

        If Not ristampa Then
            ServiziLiquidazioneIvaDiGruppo.AggiornaPaginaFinale(Me.LiqIvaGrp, totPag)
        End If
    End Sub

    Private Sub AbilitaCampiNuovoCerca()
        With Me.Form.Items
            .Item(UID_cboAnno).Enabled = True
            .Item(UID_cboPeriodo).Enabled = True
            .Item(UID_txtPaginaFinale).Enabled = False
        End With
    End Sub


    ''' <summary>
    ''' A loaded record keeps its year and period; whether its final page can be edited is decided
    ''' by IsUltimaPaginaModificabile for that record.
    ''' </summary>
    Private Sub AbilitaCampiModifica()
        With Me.Form.Items
            .Item(UID_cboAnno).Enabled = False
            .Item(UID_cboPeriodo).Enabled = False
            .Item(UID_txtPaginaFinale).Enabled = ServiziLiquidazioneIvaDiGruppo.IsUltimaPaginaModificabile(Me.LiqIvaGrp)
        End With
    End Sub


#End Region

End Class
