' Builds the Crystal Reports general-journal print and keeps the page, line and balance numbering
' running between definitive prints. GetDatiInizialiStampa produces the starting values that
' GetReport takes as report parameters. CreaProgressivoDefinitivo stores the end values, which the
' next GetDatiInizialiStampa reads back. Row-loading progress from GiornaleBollatoDM is relayed
' through this class's shared events.
Imports CrystalDecisions.CrystalReports.Engine
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Ring.DAL
Friend Class ServiziGiornaleBollato

    ''' <summary>
    ''' Re-raised from GiornaleBollatoDM while the data set loads; subscribers get the loaded and
    ''' total row counts.
    ''' </summary>
    Public Shared Event RigaCaricata(ByVal righeCaricate As Long, ByVal righeTotali As Long)
    Public Shared Event SerializzazioneRecordsetCompletata()

    ''' <summary>
    ''' An empty report path selects the built-in report. Otherwise the file is loaded with the
    ''' configured connection, so it needs parameters with the names set below.
    ''' </summary>
    Public Shared Function GetReport(ByVal adminInfo As SAPbobsCOM.AdminInfo, ByVal daData As Date, ByVal aData As Date, ByVal Definitivo As Boolean, ByVal nomePeriodo As String, ByVal paginaIniziale As Integer, ByVal rigaIniziale As Integer, ByVal saldoDareIniziale As Decimal, ByVal saldoAvereIniziale As Decimal, ByVal listaIdSerie As IList(Of Integer), ByVal listaCodiciContoDaEscludere As IList(Of String)) As ReportDocument

        Dim provDef As String
        If Definitivo Then provDef = "D" Else provDef = "P"
        Dim ReportPath As String = RingParams.GiornaleBollato.PercorsoCompletoFileReport
        Dim report As ReportDocument
        If String.IsNullOrWhiteSpace(ReportPath) Then
            'carico il report integrato...
            report = New rptGiornaleBollato()

            'parametro A DISCREZIONE Stampa transId (viene centrato il campo ref2
            If Not RingParams.GiornaleBollato.StampaNumeroTransazione Then
                ' Hides the transaction number label, field and separator line. Ref21 takes their
                ' space, widened by TransId1's width plus a fixed margin.
                With report.ReportDefinition.ReportObjects
                    .Item("lblNumeroTransazione").ObjectFormat.EnableSuppress = True
                    .Item("TransId1").ObjectFormat.EnableSuppress = True
                    .Item("Line16").ObjectFormat.EnableSuppress = True
                    .Item("Ref21").Width += .Item("TransId1").Width + 49
                End With
            End If

        Else
            'carico il report esterno...
            report = Common.Servizi.ServiziCrystalReport.LoadReportFromFile(ReportPath, RingParams.ConnessioneDb, Company.Server, Company.CompanyDB)
        End If

        'Inserimento parametri
        AddHandler GiornaleBollatoDM.RigaCaricata, AddressOf RigaCaricataHandler
        ' Handlers are attached only for the data load and removed in Finally. Repeated calls
        ' therefore neither stack handlers nor keep relaying after a failure.
        AddHandler GiornaleBollatoDM.SerializzazioneRecordsetCompletata, AddressOf SerializzazioneRecordsetCompletataHandler
        Try
            report.SetDataSource(GiornaleBollatoDM.GetDataSetGiornaleBollato(daData, aData, listaIdSerie, listaCodiciContoDaEscludere))
        Finally
            RemoveHandler GiornaleBollatoDM.RigaCaricata, AddressOf RigaCaricataHandler
            RemoveHandler GiornaleBollatoDM.SerializzazioneRecordsetCompletata, AddressOf SerializzazioneRecordsetCompletataHandler
        End Try
        report.SetParameterValue("CompanyName", adminInfo.CompanyName)
        report.SetParameterValue("CompanyAddress", adminInfo.Address)
        report.SetParameterValue("PartitaIVA", adminInfo.FederalTaxID)
        report.SetParameterValue("CodiceFiscale", adminInfo.FederalTaxID2)
        ' The printed year comes from daData only, even when aData falls in another year.
        report.SetParameterValue("Anno", daData.ToString("yyyy"))
        report.SetParameterValue("NomePeriodo", nomePeriodo)
        report.SetParameterValue("ProvDef", provDef)
        report.SetParameterValue("PaginaIniziale", paginaIniziale)
        report.SetParameterValue("RigaIniziale", rigaIniziale)
        ' Decimal balances are passed to the report as Double.
        report.SetParameterValue("SaldoDareIniziale", CDbl(saldoDareIniziale))
        report.SetParameterValue("SaldoAvereIniziale", CDbl(saldoAvereIniziale))

        Return report

    End Function

    Public Shared Sub CreaProgressivoDefinitivo(ByVal periodo As String, ByVal anno As Integer, ByVal paginaIniziale As Integer, ByVal totalePagine As Integer, ByVal rigaIniziale As Integer, ByVal rigaFinale As Integer, ByVal saldoDare As Decimal, ByVal saldoAvere As Decimal)

        ' PaginaFinale is the last page used: a start at page 11 with 5 pages gives 11 + 5 - 1 =
        ' 15.
        Dim Progressivo As New BO.GiornaleBollatoProgressivo With {
            .Periodo = periodo,
            .Anno = anno,
            .PaginaIniziale = paginaIniziale,
            .PaginaFinale = totalePagine + paginaIniziale - 1,
            .RigaIniziale = rigaIniziale,
            .RigaFinale = rigaFinale,
            .SaldoDare = saldoDare,
            .SaldoAvere = saldoAvere}

        GiornaleBollatoProgressivoDM.Crea(Progressivo)

    End Sub

    Public Shared Sub GetDatiInizialiStampa(ByVal definitivo As Boolean, ByVal daData As Date, ByVal azzeraProgressivi As Boolean, ByRef paginaIniziale As Integer, ByRef rigaIniziale As Integer, ByRef saldoDareIniziale As Decimal, ByRef saldoAvereIniziale As Decimal)

        'Imposto anzitutto i valori di default...
        paginaIniziale = 1
        rigaIniziale = 1
        saldoDareIniziale = 0
        saldoAvereIniziale = 0

        'CONTROLLO SE ESISTE UN PERIODO PRECEDENTE
        'posiziono le partire iniziali incrementando di 1 il valore presente su qiell'ultimo periodo definitivo
        If definitivo AndAlso Not azzeraProgressivi Then

            Dim progPrecedente As BO.GiornaleBollatoProgressivo = GiornaleBollatoProgressivoDM.GetLast()

            ' A GiornaleBollatoProgressivoSconosciuto result means no earlier progression exists,
            ' so the defaults remain.
            If TypeOf progPrecedente Is BO.GiornaleBollatoProgressivoSconosciuto = False Then
                paginaIniziale = progPrecedente.PaginaFinale + 1
                rigaIniziale = progPrecedente.RigaFinale + 1
                saldoDareIniziale = progPrecedente.SaldoDare
                saldoAvereIniziale = progPrecedente.SaldoAvere
            End If
        End If

    End Sub

    ''' <summary>
    ''' Relays the data layer's event to this class's subscribers.
    ''' </summary>
    Private Shared Sub RigaCaricataHandler(ByVal righeCaricate As Long, ByVal righeTotali As Long)

        RaiseEvent RigaCaricata(righeCaricate, righeTotali)

    End Sub

    Private Shared Sub SerializzazioneRecordsetCompletataHandler()

        RaiseEvent SerializzazioneRecordsetCompletata()

    End Sub

End Class
