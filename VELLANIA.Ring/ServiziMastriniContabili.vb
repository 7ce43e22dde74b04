' Builds two kinds of ledger output. GetReport loads a Crystal Reports document, which is either
' the compiled-in one or a file named in the settings. It fills the document with a dataset from
' the data layer, passes on that layer's row-progress events, and sets the company and filter
' parameters. GetMastriniProvvisori gathers business partners and/or accounts with their opening
' balances, merges posted lines with draft-document lines, and sorts them. It then uses
' GetDtoFinale to put a header row before each code's lines, with running balances, and numbers
' every row in sequence. The events are Shared, so subscribers attach to the class and receive
' events from every call.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports SAPbobsCOM
Imports CrystalDecisions.Shared
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.Entities
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL

Public Class ServiziMastriniContabili

#Region " Report "

    '================================================================================
    'Report
    '================================================================================

    Public Shared Function GetReport(codiceBpContoDa As String, codiceBpContoA As String, dataDa As Date, dataA As Date?, soloPartiteAperte As Boolean, businessPartners As Boolean, listaIdSerie As IList(Of Integer)) As ReportDocument

        ' Filled from the company service admin info; it supplies the company name, address and
        ' the two tax identifiers for the report header.
        Dim companyServer As AdminInfo

        Dim report As ReportDocument
        Dim dsReport As DsRptMastriniContabili
        Dim dataAReport As Date

        'Determina valori parametri
        '-----------------------------------------------------------------------------------
        companyServer = Company.GetCompanyService.GetAdminInfo

        If dataA.HasValue Then
            dataAReport = dataA.Value
        Else
            ' A missing end date becomes 31/12/3000 only for the printed DataA parameter; the
            ' dataset query below still receives the original nullable dataA.
            dataAReport = New Date(3000, 12, 31)
        End If
        '-----------------------------------------------------------------------------------

        'Determina percorso file report e carica report
        '-----------------------------------------------------------------------------------
        Dim percorsoReport As String
        percorsoReport = RingParams.MastriniContabili.PercorsoCompletoFileReport
        ' An empty or blank configured path falls back to the report class built into the project;
        ' any other path is loaded from file and given the database connection details.
        If String.IsNullOrWhiteSpace(percorsoReport) Then
            report = New rptMastriniContabili
        Else
            report = Common.Servizi.ServiziCrystalReport.LoadReportFromFile(percorsoReport, RingParams.ConnessioneDb, Company.Server, Company.CompanyDB)
        End If
        '-----------------------------------------------------------------------------------

        'Carica DsReport per collegamento al report
        '-----------------------------------------------------------------------------------
        AddHandler DAL.MastriniContabiliDM.StampaMastriniContabili.RigaCaricata, AddressOf RigaCaricataHandler
        AddHandler DAL.MastriniContabiliDM.StampaMastriniContabili.RigaSaldiInizialiCaricata, AddressOf RigaSaldiInizialiCaricataHandler
        ' Both handlers are attached before loading so that progress from the data layer reaches
        ' this class's subscribers during the load.
        Try
            dsReport = DAL.MastriniContabiliDM.StampaMastriniContabili.GetDataSetMastriniContabili(dataDa, dataA, codiceBpContoDa, codiceBpContoA, soloPartiteAperte, businessPartners, listaIdSerie)

            ' Raised after the dataset is complete and before it is bound, so listeners can tell
            ' that row loading has ended and the report phase has begun.
            RaiseEvent CaricamentoReport()

            report.SetDataSource(dsReport)
        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original stack trace; the Catch exists only
            ' alongside the Finally that detaches the handlers.
            Throw
        Finally
            ' Detaching here, even on failure, stops subscriptions from piling up on the shared
            ' data-layer events when GetReport is called more than once.
            RemoveHandler DAL.MastriniContabiliDM.StampaMastriniContabili.RigaCaricata, AddressOf RigaCaricataHandler
            RemoveHandler DAL.MastriniContabiliDM.StampaMastriniContabili.RigaSaldiInizialiCaricata, AddressOf RigaSaldiInizialiCaricataHandler
        End Try
        '-----------------------------------------------------------------------------------

        'Collega report a DsReport e inizializza parametri
        '-----------------------------------------------------------------------------------
        report.SetParameterValue("CompanyName", companyServer.CompanyName)
        ' The report, including any custom file, must declare each parameter name set here and
        ' below, or SetParameterValue fails.
        report.SetParameterValue("CompanyAddress", companyServer.Address)
        report.SetParameterValue("PartitaIVA", companyServer.FederalTaxID)
        report.SetParameterValue("CodiceFiscale", companyServer.FederalTaxID2)

        report.SetParameterValue("CodiceBpContoDa", codiceBpContoDa)
        report.SetParameterValue("CodiceBpContoA", codiceBpContoA)
        report.SetParameterValue("DataDa", dataDa)
        ' Uses dataAReport rather than dataA, so the report always receives a concrete date.
        report.SetParameterValue("DataA", dataAReport)
        report.SetParameterValue("SoloPartiteAperte", soloPartiteAperte)
        '-----------------------------------------------------------------------------------

        Return report

    End Function


    ''' <summary>
    ''' Shared events: overlapping calls from different threads would send their progress counts to
    ''' the same subscribers.
    ''' </summary>
    Public Shared Event RigaCaricata(righeCaricate As Long, righeTotali As Long)
    Public Shared Event RigaSaldiInizialiCaricata(righeCaricate As Long, righeTotali As Long)
    Public Shared Event CaricamentoReport()
    ''' <summary>
    ''' Only forwards the data-layer counts unchanged to this class's own event.
    ''' </summary>
    Private Shared Sub RigaCaricataHandler(righeCaricate As Long, righeTotali As Long)
        RaiseEvent RigaCaricata(righeCaricate, righeTotali)
    End Sub
    Private Shared Sub RigaSaldiInizialiCaricataHandler(righeCaricate As Long, righeTotali As Long)
        RaiseEvent RigaSaldiInizialiCaricata(righeCaricate, righeTotali)
    End Sub


#End Region


#Region " Mastrini Provvisori "

    '================================================================================
    'Mastrini Provvisori
    '================================================================================

    Public Shared Function GetMastriniProvvisori(pars As FiltriOpzioniMastriniProvvisori) As IList(Of DtoMastriniProvvisoriDettaglio)
        ' Collects the business-partner section first and the account section after it, in that
        ' order.
        Dim r As New List(Of DtoMastriniProvvisoriDettaglio)
        'Se richiesto, determina la data di inizio dell'esercizio
        Dim dataInizioEsercizio As Date?
        Dim id As Integer
        'Db
        Dim dbBps As Generic.IList(Of DtoMastriniProvvisoriBpConto)
        Dim dbConti As Generic.IList(Of DtoMastriniProvvisoriBpConto)
        'Mastrini provvisori
        Dim result As List(Of DtoMastriniProvvisoriDettaglio)
        Dim mpBps As List(Of DtoMastriniProvvisoriDettaglio)
        Dim mpConti As List(Of DtoMastriniProvvisoriDettaglio)

        ' The start of the financial year is looked up only when an opening balance is requested
        ' in that mode; otherwise it stays Nothing when passed to the data layer.
        If pars.MostraSaldoDiApertura And pars.TipoCalcoloSaldoApertura = FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.AllInizioEsercizio Then
            dataInizioEsercizio = GetDataInizioEsercizio(pars)
        End If


        id = 0

        If pars.AnalizzaBP Then
            result = New List(Of DtoMastriniProvvisoriDettaglio)

            ' The opening-balance call below gets this same list, and GetDtoFinale reads
            ' SaldoIniziale from these items, so the balances must be set before that step.
            dbBps = DAL.MastriniProvvisoriDM.GetElencoBP(pars, dataInizioEsercizio)

            'Recupera sdo apertura
            If pars.MostraSaldoDiApertura And GetDataRiferimento(pars).HasValue Then DAL.MastriniProvvisoriDM.SetSaldoAperturaBP(pars, dataInizioEsercizio, dbBps)

            '-----------------------------------------------------------------------------------------------------------------------------------------
            result.AddRange(DAL.MastriniProvvisoriDM.GetMastriniDettaglioBP(pars)) 'Reperisce DtoMastriniProvvisoriDettaglio

            result.AddRange(DAL.MastriniProvvisoriDM.GetMastriniDettaglioBozzeDoc(pars, True))

            ' Sorting by registration date, then transaction number, then document id fixes the
            ' order in which GetDtoFinale adds up each code's running balance.
            result = result.OrderBy(Function(b) b.DataRegistrazione).ThenBy(Function(b) b.NumeroTransazionePerOrdinamento).ThenBy(Function(b) b.IdDocumento).ToList
            '-----------------------------------------------------------------------------------------------------------------------------------------

            mpBps = GetDtoFinale(dbBps, result, "B")
            r.AddRange(mpBps)
        End If

        ' With AnalizzaConti set but an empty Conti list, no account rows are produced at all.
        If pars.AnalizzaConti AndAlso pars.Conti.Count > 0 Then


            result = New List(Of DtoMastriniProvvisoriDettaglio)
            'Determina elenco Conti
            dbConti = DAL.MastriniProvvisoriDM.GetElencoConti(pars, dataInizioEsercizio)
            ' Keeps only the accounts the caller picked; detail lines for other accounts are then
            ' dropped in GetDtoFinale.
            dbConti = dbConti.Where(Function(c) pars.Conti.Contains(c.CodiceBpConto)).ToList
            'Recupera sdo apertura
            If pars.MostraSaldoDiApertura And GetDataRiferimento(pars).HasValue Then DAL.MastriniProvvisoriDM.SetSaldoAperturaConti(pars, dataInizioEsercizio, dbConti)

            '-----------------------------------------------------------------------------------------------------------------------------------------
            result.AddRange(DAL.MastriniProvvisoriDM.GetMastriniDettaglioConti(pars)) 'Reperisce DtoMastriniProvvisoriDettaglio

            result.AddRange(DAL.MastriniProvvisoriDM.GetMastriniDettaglioBozzeDoc(pars, False))

            result = result.OrderBy(Function(b) b.DataRegistrazione).ThenBy(Function(b) b.NumeroTransazionePerOrdinamento).ThenBy(Function(b) b.IdDocumento).ToList
            '-----------------------------------------------------------------------------------------------------------------------------------------

            mpConti = GetDtoFinale(dbConti, result, "C")
            r.AddRange(mpConti)
        End If


        ' Ids run from 1 across both sections in final order; for example, two partners with three
        ' lines each give eight rows, numbered 1 to 8.
        For Each b As DtoMastriniProvvisoriDettaglio In r
            id = id + 1
            b.Id = id
        Next

        Return r

    End Function

    ''' <summary>
    ''' For each code, in the order of the list, adds a header row carrying the description in
    ''' Osservazioni and the opening balance, then that code's details with a running balance. With
    ''' an opening balance of 100, a line with Dare 50 and Avere 20 gives 130, and a following Avere
    ''' 40 gives 90. The detail objects themselves are changed and reused, not copied.
    ''' </summary>
    Private Shared Function GetDtoFinale(dtoElencoBpConti As Generic.IList(Of DtoMastriniProvvisoriBpConto), dtoDettaglio As Generic.IList(Of DtoMastriniProvvisoriDettaglio), tipoRiga As String) As Generic.IList(Of DtoMastriniProvvisoriDettaglio)
        Dim result As New List(Of DtoMastriniProvvisoriDettaglio)
        Dim DettaglioBpConto As List(Of DtoMastriniProvvisoriDettaglio)
        Dim saldoInternoCorrente As Decimal
        Dim saldoEsternoCorrente As Decimal

        ' A code with no detail lines still produces its header row.
        For Each dtoBpConto As DtoMastriniProvvisoriBpConto In dtoElencoBpConti
            result.Add(New DtoMastriniProvvisoriDettaglio With {.CodiceBpConto = dtoBpConto.CodiceBpConto, .Osservazioni = dtoBpConto.Descrizione, .SaldoAccumulatoDivisaInterna = dtoBpConto.SaldoInizialeDivisaInterna, .SaldoAccumulatoDivisaEsterna = dtoBpConto.SaldoInizialeDivisaEsterna, .TipoRiga = tipoRiga})

            saldoInternoCorrente = dtoBpConto.SaldoInizialeDivisaInterna
            saldoEsternoCorrente = dtoBpConto.SaldoInizialeDivisaEsterna

            ' Where keeps the sorted order from the caller, so balances add up chronologically.
            ' Detail lines whose code is not in the list never appear in the result.
            DettaglioBpConto = dtoDettaglio.Where(Function(B) B.CodiceBpConto = dtoBpConto.CodiceBpConto).ToList
            For Each bpDetail As DtoMastriniProvvisoriDettaglio In DettaglioBpConto
                ' Each line adds Dare minus Avere, so a positive balance means a net debit; the
                ' internal and external currencies are added up separately.
                saldoInternoCorrente = saldoInternoCorrente + (bpDetail.DareDivisaInterna - bpDetail.AvereDivisaInterna)
                saldoEsternoCorrente = saldoEsternoCorrente + (bpDetail.DareDivisaEsterna - bpDetail.AvereDivisaEsterna)

                bpDetail.SaldoAccumulatoDivisaInterna = saldoInternoCorrente
                bpDetail.SaldoAccumulatoDivisaEsterna = saldoEsternoCorrente
                result.Add(bpDetail)
            Next


        Next


        Return result

    End Function

    Private Shared Function GetDataRiferimento(filtri As FiltriOpzioniMastriniProvvisori) As Date?
        'Restituisce per come la data di riferimento da utilizzare per recuperare il saldo di apertura.
        'Se non ci sono date di riferimento restituisce Nothing.
        '-------------------------------------------------------------------------------------------------
        If filtri.FiltroDataRegistrazione And filtri.DataRegistrazioneDa.HasValue Then
            Return filtri.DataRegistrazioneDa.Value
        ElseIf filtri.FiltroDataDocumento And filtri.DataDocumentoDa.HasValue Then
            Return filtri.DataDocumentoDa.Value
        ElseIf filtri.FiltroDataScadenza And filtri.DataScadenzaDa.HasValue Then
            Return filtri.DataScadenzaDa.Value
        End If
        ' In a Date? function this returns an empty value, which turns off both the
        ' opening-balance lookup and the start-of-year lookup.
        Return Nothing
    End Function

    Private Shared Function GetDataInizioEsercizio(filtri As FiltriOpzioniMastriniProvvisori) As Date?
        'Restituisce la data di inizio dell'esercizio della data di riferimento.
        'Se non ci sono date di riferimento restituisce Nothing.
        '-------------------------------------------------------------------------------------------------
        Dim dataRif As Date?


        dataRif = GetDataRiferimento(filtri)
        If dataRif.HasValue Then
            ' The start of the period is taken from the period table for the reference date, not
            ' from the calendar year.
            Return PeriodsCategoryDM.GetDataInizioPeriodo(dataRif.Value)
        End If
        Return Nothing
    End Function

#End Region

End Class
