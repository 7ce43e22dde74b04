''' <summary>
''' Funzioni per la gestione e la stampa dei registri Iva e relativi progressivi
''' </summary>
''' <remarks></remarks>
Friend Class ServiziRegistriIva

    ''' <summary>
    ''' Torna l'istanza del report del registro
    ''' </summary>
    ''' <param name="r">Registro Iva</param>
    ''' <param name="adminInfo">Oggetto del DI-Api contenente informazioni sulla azienda</param>
    ''' <param name="daData">Tutti i dati da cu filtrare</param>
    ''' <param name="aData">Tutti i dati a cui filtrare</param>
    ''' <param name="Definitivo">stabilisce se la stampa è definitiva o meno (True = definitiva)</param>
    ''' <param name="nomePeriodo">Nome periodo: prima parte della Key utilizzata dalla Key utilizzata per il periodo 3 o 1</param>
    ''' <remarks></remarks>
    Public Shared Function GetReportRegistro(ByVal r As BO.RegistroIvaDefinizione, ByVal adminInfo As SAPbobsCOM.AdminInfo, _
                                    ByVal daData As Date, ByVal aData As Date, ByVal Definitivo As Boolean, _
                                    ByVal nomePeriodo As String, ByVal paginaIniziale As Integer, _
                                    ByVal tipoData As BO.EnumTipoDataIVA) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' The report receives "D" for final prints and "P" for drafts.
        Dim prov As String
        If Definitivo Then
            prov = "D"
        Else
            prov = "P"
        End If

        'determinazione del flag che gestisce la visualizzazione del dettaglio e relativa colonna acquisti, vendite e Reverse Charge

        Dim Dettaglio As Boolean
        Dim Interpellato As Boolean
        ' Summary registers get no detail; sales and purchase registers get both flags; every
        ' other type gets detail only.
        Select Case r.Tipo
            Case BO.RegistroIvaDefinizione.EnumTipo.RegistroRiepilogo
                Dettaglio = False
                Interpellato = True
            Case BO.RegistroIvaDefinizione.EnumTipo.RegistroVendite, BO.RegistroIvaDefinizione.EnumTipo.RegistroAcquisti
                Dettaglio = True
                Interpellato = True
            Case Else
                Dettaglio = True
                Interpellato = False
        End Select

        Dim rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim NomeReport As String

        NomeReport = RingParams.RegistriIVA.Report

        ' An empty or blank setting uses the built-in report. A named file must exist or the print
        ' stops with an exception.
        If String.IsNullOrWhiteSpace(NomeReport) Then
            rpt = New rptRegistroIVA
        Else
            If IO.File.Exists(NomeReport) Then
                rpt = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                rpt.Load(NomeReport)
                ' The database connection is reset only when credentials or a connection string
                ' are configured; otherwise the report keeps its saved connection.
                If RingParams.ConnessioneDb.CredenzialiOStringaConnessioneImpostati Then
                    Common.Servizi.ServiziCrystalReport.SetConnection(rpt, Company.Server, Company.CompanyDB, RingParams.ConnessioneDb)
                End If
            Else
                Throw New ApplicationException(String.Format("File '{0}' inesistente.", NomeReport))
            End If
        End If

        rpt.SetDataSource(DAL.RegistroIvaDM.GetDataSetRegistroIva(r, Dettaglio, Interpellato, daData, aData, tipoData))

        ' Titolo
        rpt.SetParameterValue("CompanyName", adminInfo.CompanyName)
        rpt.SetParameterValue("CompanyAddress", adminInfo.Address)
        rpt.SetParameterValue("PartitaIVA", adminInfo.FederalTaxID)
        rpt.SetParameterValue("CodiceFiscale", adminInfo.FederalTaxID2)
        ' The year always comes from the start date, so a range crossing two years shows the first
        ' one.
        rpt.SetParameterValue("Anno", daData.ToString("yyyy"))
        rpt.SetParameterValue("NomePeriodo", nomePeriodo)
        rpt.SetParameterValue("ProvDef", prov)
        rpt.SetParameterValue("Titolo", r.Descrizione)

        ' Testo aggiuntivo
        Dim testoAggiuntivo As String = r.TestoAggiuntivoStampa

        ' Only drafts get the note on which date type was used, joined with " - " only when there
        ' is already text.
        If Not (Definitivo) Then
            If Not (String.IsNullOrEmpty(testoAggiuntivo)) Then
                testoAggiuntivo &= " - "
            End If
            testoAggiuntivo &= "Basato su " & EnumTipoDataIVAExtensions.GetDescrizione(tipoData)
        End If

        rpt.SetParameterValue("TestoAggiuntivo", testoAggiuntivo)

        ' Label riepilogo
        Select Case r.Tipo
            Case BO.RegistroIvaDefinizione.EnumTipo.RegistroVendite
                rpt.SetParameterValue("lblRiepilogoStd", "Vendite")
                rpt.SetParameterValue("lblRiepilogoIsAcq", "Vendite reverse charge")
            Case BO.RegistroIvaDefinizione.EnumTipo.RegistroAcquisti
                rpt.SetParameterValue("lblRiepilogoStd", "Acquisti")
                rpt.SetParameterValue("lblRiepilogoIsAcq", "Vendite")
            Case Else
                rpt.SetParameterValue("lblRiepilogoStd", "")
                rpt.SetParameterValue("lblRiepilogoIsAcq", "")
        End Select


        rpt.SetParameterValue("PaginaIniziale", paginaIniziale)

        Return rpt

    End Function


    Public Shared Sub CreaProgressivoDefinitivo(ByVal codRegistro As String, ByVal periodo As String, ByVal anno As Integer, ByVal paginaIniziale As Integer, ByVal totalePagine As Integer)


        Dim regProgr As New BO.RegistroIvaProgressivo

        regProgr.CodiceRegistroIva = codRegistro
        regProgr.Periodo = periodo
        regProgr.Anno = anno
        regProgr.PaginaIniziale = paginaIniziale
        ' The last page number is the first page plus the page count minus one, so a print
        ' starting at page 12 with 5 pages ends at page 16; a count of zero stores a last page one
        ' lower than the first.
        regProgr.PaginaFinale = totalePagine + paginaIniziale - 1

        Servizi.ServiziRegistroIvaProgressivo.Crea(regProgr)

    End Sub


    ''' <summary>
    ''' Se il report è in modalità definitivo il numero di pagina iniziale viene
    ''' ottenuta dopo aver calcolato il successivo numero di pagina dall'ultima
    ''' stampa (se esiste) o dal valore iniziale
    ''' 
    ''' Restituisce 1, se il report non è definitivo.
    ''' </summary>
    ''' <param name="definitivo">indica se la stampa è in modalità definitivo</param>
    ''' <param name="defReg">definizione Registro Iva del quale dove calcolare la nuova pagina</param>
    ''' <returns>Valore da assegnare alla proprietà ReportOptions.PageRangeStart dell'istanza di ReportDocument</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPaginaIniziale(ByVal definitivo As Boolean, ByVal defReg As BO.RegistroIvaDefinizione, ByVal daData As DateTime) As Integer

        Dim paginaIniziale As Integer
        ' Draft prints always start at page 1 and never read the stored final prints.
        If Not (definitivo) Then
            paginaIniziale = 1
        Else
            ' Definitivo
            If daData.Month = 1 Then
                ' Reset a gennaio
                paginaIniziale = 1
            Else
                ' Outside January the numbering carries on from the last stored final print of
                ' this register code, whatever its period or year. With none stored, it follows
                ' the register's own last previous page, e.g. 40 gives 41.
                Dim curRegProat As BO.RegistroIvaProgressivo = Servizi.ServiziRegistroIvaProgressivo.GetLast(defReg.Codice)
                If TypeOf curRegProat Is BO.RegistroIvaProgressivoSconosciuto Then
                    paginaIniziale = defReg.UltimaPaginaPrecedente + 1
                Else
                    paginaIniziale = curRegProat.PaginaFinale + 1
                End If
            End If
        End If

        Return paginaIniziale

    End Function

    Public Shared Function TuttiRegistriStampati(ByVal anno As Integer, ByVal periodo As String, ByVal meseInizioPeriodoContabile As Integer) As Boolean

        'sono tutti stampati se i progressivi effettivi stampati sono uguali ai i potenziali da stampare

        'determinazione dell'eventuale rettifiva
        If ServiziStampeFiscali.GetPeriodo(periodo).TipoPeriodo = BO.EnumModalitaIVA.TrimestraleLiquidatoPrecedente Then
            ' For this period type the check uses the previous period instead, for both the
            ' registers due and the ones printed.
            periodo = ServiziStampeFiscali.GetPeriodoPrecedente(periodo, anno, meseInizioPeriodoContabile)
        End If

        'determinazione progressivi da stampare
        Dim registriProgressivi As IList(Of BO.RegistroIvaDefinizione) = Servizi.ServiziRegistroIvaDefinizione.GetStampabiliPerPeriodo(anno, ServiziStampeFiscali.GetPeriodo(periodo))

        'determinazione progressivi stampati
        Dim codiciDareRimuovere = From p In Servizi.ServiziRegistroIvaProgressivo.GetByPeriodo(anno, periodo) Select p.CodiceRegistroIva

        'rimozione
        Dim p7 = From p In registriProgressivi Where Not (codiciDareRimuovere.Contains(p.Codice))

        'I progressivi salvati nella tabella dei progresivi devono corrispondere a quelli possibili:
        'conseguentemente il conteggio di quelli rimanenti deve essere 0
        Dim tuttiStampati As Boolean
        ' Only registers due but not printed make this False. Extra or repeated printed records
        ' change nothing, and with no register due the result is True.
        If (p7.Any()) Then
            tuttiStampati = False
        Else
            tuttiStampati = True
        End If

        Return tuttiStampati

    End Function
    Public Shared Function IsStampatoInDefinitivo(ByVal codiceRegistro As String) As Boolean

        Dim registriProgrDate = Servizi.ServiziRegistroIvaProgressivo.GetLast(codiceRegistro)
        ' True as soon as any final print is stored for the register, in any period or year.
        If TypeOf registriProgrDate Is BO.RegistroIvaProgressivoSconosciuto Then
            Return False
        End If
        Return True

    End Function

End Class
