' Builds, validates and reports a group VAT settlement for the parent company, combining the
' parent's own VAT settlement with amounts read from each subsidiary database through the Service
' Layer. CalcolaLiquidazioneIvaDiGruppo drives the calculation: it fills the carried-forward
' credits, then the company list, then sorts the list and sets the starting page. The company list
' is read period by period for ordinary periods, and is built by summing the year's saved group
' settlements for the annual period. Valida with crea set checks the result, AggiornaPaginaFinale
' writes the printed last page back to the stored record, and GetReport turns a settlement into a
' Crystal report. All sequencing rules rest on GetLast, GetByKey and GetLastByAnno, and the code
' treats a LiquidazioneIvaDiGruppoSconosciuta instance as meaning that no settlement exists.
Imports System.Data.SqlClient
Imports SAPbobsCOM
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.Eccezioni
Imports VELLANIA.ServiceLayerClient.Connection
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.DAL.SL
Imports VELLANIA.Ring.DAL.SL.Clients

Public Class ServiziLiquidazioneIvaDiGruppo

#Region "Validazione"

    ''' <summary>
    ''' Returns False with only the first failing rule's message in messaggioValidazione. With crea
    ''' False, only the year, the period and the parent-company role are checked. With crea True it
    ''' also checks the period type, the sequence against earlier settlements, the company list and
    ''' the non-negative totals, in that order, so a sequence error hides any company-list error.
    ''' </summary>
    Public Shared Function Valida(liqIvaGrp As LiquidazioneIvaDiGruppo, crea As Boolean, Optional ByRef messaggioValidazione As String = "") As Boolean
        messaggioValidazione = ""

        If liqIvaGrp.Anno <= 0 Then
            messaggioValidazione = "Selezionare l'anno."
            Return False
        End If
        If String.IsNullOrWhiteSpace(liqIvaGrp.Periodo) Then
            messaggioValidazione = "Selezionare il periodo."
            Return False
        End If

        ' Checked regardless of crea, so a company not configured as the parent fails validation
        ' in every mode.
        If Context.ParametriLiquidazioneIvaDiGruppo.TipoSocieta <> ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllante Then
            messaggioValidazione = "La liquidazione IVA di gruppo può essere elaborata solo dalla società controllante."
            Return False
        End If

        If crea Then
            If Not ServiziStampeFiscali.ValidaTipoPeriodoConTipoPeriodoParametrizzazione(ServiziStampeFiscali.GetPeriodo(liqIvaGrp.Periodo), messaggioValidazione) Then
                Return False
            End If
            If Not ValidaProgressivo(liqIvaGrp.Periodo, liqIvaGrp.Anno, messaggioValidazione) Then
                Return False
            End If
            If Not ValidaElencoSocieta(liqIvaGrp, messaggioValidazione) Then
                Return False
            End If
            If liqIvaGrp.TotaleImpostaDebito < 0 Then
                messaggioValidazione = "Il totale imposta a debito non può essere negativo."
                Return False
            End If
            If liqIvaGrp.TotaleImpostaCredito < 0 Then
                messaggioValidazione = "Il totale imposta a credito non può essere negativo."
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Enforces that group settlements are created in sequence, with no gaps and no repeats.
    ''' </summary>
    Private Shared Function ValidaProgressivo(codicePeriodoInStampa As String, annoInStampa As Integer, ByRef messaggioValidazione As String) As Boolean
        messaggioValidazione = ""

        Dim ultimaLiqIvaGrp = GetLast()
        ' No group settlement has been saved yet: only the start year and period from the general
        ' fiscal print parameters are accepted. For example, if they say year A and period P, only
        ' exactly (A, P) passes.
        If TypeOf ultimaLiqIvaGrp Is LiquidazioneIvaDiGruppoSconosciuta Then
            If (annoInStampa = Context.RingParams.StampeFiscali.AnnoInizio) AndAlso (codicePeriodoInStampa = Context.RingParams.StampeFiscali.PeriodoInizio) Then
                Return True
            Else
                messaggioValidazione = "Il periodo in stampa non coincide col periodo d'inizio impostato nella parametrizzazione generale."
                Return False
            End If
        End If

        ' Rejects a year/period pair that already has a saved group settlement.
        Dim isPeriodoGiaStato As Boolean = Not TypeOf GetByKey(annoInStampa, codicePeriodoInStampa) Is LiquidazioneIvaDiGruppoSconosciuta
        If isPeriodoGiaStato Then
            messaggioValidazione = "Il periodo selezionato è già stato stampato."
            Return False
        End If

        ' The annual period is checked against the last settlement of the same year rather than
        ' the overall last one, and at least one earlier settlement in that year is required.
        If ServiziStampeFiscali.GetPeriodo(codicePeriodoInStampa).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Dim ultimaLiqIvaGrpInAnno = GetLastByAnno(annoInStampa)
            If TypeOf ultimaLiqIvaGrpInAnno Is LiquidazioneIvaDiGruppoSconosciuta Then
                messaggioValidazione = "Per l'anno in questione non è stato stampato nessun periodo precedente."
                Return False
            Else
                If ServiziStampeFiscali.IsPeriodiSequenziali(ultimaLiqIvaGrpInAnno.Periodo, ultimaLiqIvaGrpInAnno.Anno, codicePeriodoInStampa, annoInStampa) Then
                    Return True
                Else
                    messaggioValidazione = "Per l'anno in questione non sono stati stampati tutti i periodi precedenti."
                    Return False
                End If
            End If
        End If

        ' Ordinary periods must directly follow the overall last saved settlement, which may lie
        ' in the previous year, as decided by IsPeriodiSequenziali.
        If Not ServiziStampeFiscali.IsPeriodiSequenziali(ultimaLiqIvaGrp.Periodo, ultimaLiqIvaGrp.Anno, codicePeriodoInStampa, annoInStampa) Then
            messaggioValidazione = "Non sono stati stampati i periodi precedenti."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The first failing row stops the loop, and its message names the company by database name or,
    ''' once that is known, by business name.
    ''' </summary>
    Private Shared Function ValidaElencoSocieta(liqIvaGrp As LiquidazioneIvaDiGruppo, ByRef messaggioValidazione As String) As Boolean
        messaggioValidazione = ""

        If Not liqIvaGrp.ElencoSocieta.Any() Then
            messaggioValidazione = "Deve essere specificata almeno una società."
            Return False
        End If

        For Each soc In liqIvaGrp.ElencoSocieta
            Dim dbName = soc.NomeDatabase
            If String.IsNullOrWhiteSpace(dbName) Then
                messaggioValidazione = "Non è stato specificato il nome del database della società."
                Return False
            End If
            If String.IsNullOrWhiteSpace(soc.RagioneSociale) Then
                messaggioValidazione = $"{dbName}: non è stata specificata la ragione sociale della società."
                Return False
            End If
            Dim rs = soc.RagioneSociale
            If soc.ImportoIvaDebito < 0 Then
                messaggioValidazione = $"{rs}: l'importo dell'IVA a debito non può essere negativo."
                Return False
            End If
            If soc.ImportoIvaCredito < 0 Then
                messaggioValidazione = $"{rs}: l'importo dell'IVA a credito non può essere negativo."
                Return False
            End If
            ' A company may carry a debit or a credit but not both; both amounts at zero is
            ' allowed.
            If soc.ImportoIvaDebito <> 0 AndAlso soc.ImportoIvaCredito <> 0 Then
                messaggioValidazione = $"{rs}: non è possibile specificare contemporaneamente un importo di IVA a debito e un importo di IVA a credito."
                Return False
            End If
            ' Rows built without a VAT settlement for the period fail here, so a group settlement
            ' cannot be created until every member's own settlement exists.
            If Not soc.LiquidazioneIvaPresente Then
                messaggioValidazione = $"{rs}: per la società non è stata stampata la liquidazione IVA del periodo."
                Return False
            End If
        Next

        ' Every name is non-blank here because of the loop above. Names are compared lowercased
        ' and trimmed, so "DB1" and " db1" count as the same database, and the message lists the
        ' key "db1".
        Dim listaDbDuplicato = liqIvaGrp.ElencoSocieta.GroupBy(Function(s) s.NomeDatabase.ToLower.Trim) _
                                                      .Where(Function(g) g.Count() > 1) _
                                                      .Select(Function(g) g.Key).ToList()
        If listaDbDuplicato.Any Then
            messaggioValidazione = "Le seguenti società sono presenti più di una volta: " & String.Join(", ", listaDbDuplicato)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Annual settlements can always be deleted; any other settlement only when it is the most
    ''' recent one saved, so the sequence enforced by ValidaProgressivo keeps no gaps.
    ''' </summary>
    Public Shared Function ValidaElimina(e As LiquidazioneIvaDiGruppo, ByRef messaggioValidazione As String) As Boolean
        messaggioValidazione = ""

        If ServiziStampeFiscali.GetPeriodo(e.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Return True
        End If

        If Not IsUltimaLiquidazioneInAssoluto(e) Then
            messaggioValidazione = "Eliminazione impossibile: la liquidazione IVA di gruppo in questione non è l'ultima."
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Ricerca"

    ''' <summary>
    ''' The lookups delegate to LiquidazioneIvaDiGruppoDM; callers in this class test the result for
    ''' LiquidazioneIvaDiGruppoSconosciuta to detect absence instead of testing for Nothing.
    ''' </summary>
    Public Shared Function GetByKey(anno As Integer, periodo As String) As LiquidazioneIvaDiGruppo
        Return LiquidazioneIvaDiGruppoDM.GetByKey(anno, periodo)
    End Function

    Public Shared Function GetByKey(code As String) As LiquidazioneIvaDiGruppo
        Return LiquidazioneIvaDiGruppoDM.GetByKey(code)
    End Function

    Public Shared Function GetLast() As LiquidazioneIvaDiGruppo
        Return LiquidazioneIvaDiGruppoDM.GetLast()
    End Function

    Public Shared Function GetLastByAnno(anno As Integer) As LiquidazioneIvaDiGruppo
        Return LiquidazioneIvaDiGruppoDM.GetLast(anno)
    End Function

    Public Shared Function GetByAnno(anno As Integer) As IList(Of LiquidazioneIvaDiGruppo)
        Return LiquidazioneIvaDiGruppoDM.GetByAnno(anno)
    End Function

    ''' <summary>
    ''' Returns the group settlement of the period before periodo in the same year, or the unknown
    ''' instance when there is none.
    ''' </summary>
    Private Shared Function GetLiquidazioneDiGruppoPrecedente(periodo As String, anno As Integer, meseInizioPeriodoDichiarazione As Integer) As LiquidazioneIvaDiGruppo
        Dim periodoPrecedente As String = ""
        Try
            ' An ApplicationException from the lookup is swallowed and leaves the code empty,
            ' which is then treated as no previous period; any other exception is rethrown.
            periodoPrecedente = ServiziStampeFiscali.GetPeriodoPrecedente(periodo, anno, meseInizioPeriodoDichiarazione)
        Catch ex As ApplicationException

        Catch ex As Exception
            Throw
        End Try

        If periodoPrecedente <> "" Then
            Return GetByKey(anno, periodoPrecedente)
        Else
            Return LiquidazioneIvaDiGruppoSconosciuta.GetInstance()
        End If
    End Function

    ''' <summary>
    ''' Both credits start at zero and stay zero on any path that does not set them; each call sets
    ''' at most one of the two.
    ''' </summary>
    Private Shared Sub GetCreditiPrecedenti(anno As Integer, codicePeriodo As String, _
                                            ByRef creditoAnnoPrecedente As Decimal, ByRef creditoPeriodoPrecedente As Decimal)
        creditoAnnoPrecedente = 0
        creditoPeriodoPrecedente = 0

        Dim periodo As PeriodoIva = ServiziStampeFiscali.GetPeriodo(codicePeriodo)
        Dim dataInizialePeriodoStampa As DateTime = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(codicePeriodo, anno)

        ' In the annual period only the previous-year credit can apply.
        If periodo.TipoPeriodo = EnumModalitaIVA.Annuale Then
            Dim codicePrimoPeriodo = ServiziStampeFiscali.GetPrimoPeriodo(Context.RingParams.LiquidazioneIVA.Modalita).CodPeriodo
            Dim primaLiquidazioneIvaDiGruppo As LiquidazioneIvaDiGruppo = GetByKey(anno, codicePrimoPeriodo)
            If TypeOf primaLiquidazioneIvaDiGruppo Is LiquidazioneIvaDiGruppoSconosciuta Then
                'Non è stata stampata almeno la prima liquidazione di gruppo: il riporto va recuperato dalla parametrizzazione
                creditoAnnoPrecedente = Context.ParametriLiquidazioneIvaDiGruppo.CreditoPrecedente
            ElseIf dataInizialePeriodoStampa.Month = 1 Then
                'Se il primo periodo è stato stampato, e il periodo in questione è il primo di anno -> riporto prelevato dalla prima liquidazione dell'anno
                creditoAnnoPrecedente = primaLiquidazioneIvaDiGruppo.AnnoPrecedenteCredito
            End If
        Else  'Periodo intermedio: potrebbe esserci un riporto del periodo precedente o un riporto dell'anno precedente (solo per i periodi $P001 e $G001 della modalita mensile)
            If (dataInizialePeriodoStampa.Month = 1) = True Then 'Se come mese iniziale è gennaio e quindi primo periodo dell'anno si studia il riporto dell'anno precedente
                creditoAnnoPrecedente = Context.ParametriLiquidazioneIvaDiGruppo.CreditoPrecedente
            ElseIf IsPrimaLiquidazioneInAssoluto() = True Then
                creditoPeriodoPrecedente = Context.ParametriLiquidazioneIvaDiGruppo.CreditoPrecedente
            Else
                ' Otherwise the previous period's group total credit carries forward, and it stays
                ' zero when that period has no settlement. For example, a previous period with
                ' TotaleImpostaCredito 1200 gives creditoPeriodoPrecedente 1200.
                Dim ultimoDaPagareDiGruppo As LiquidazioneIvaDiGruppo = GetLiquidazioneDiGruppoPrecedente(codicePeriodo, anno, 1)
                If Not TypeOf ultimoDaPagareDiGruppo Is LiquidazioneIvaDiGruppoSconosciuta Then
                    creditoPeriodoPrecedente = ultimoDaPagareDiGruppo.TotaleImpostaCredito
                End If
            End If
        End If
    End Sub

#End Region

#Region "Calcolo liquidazione IVA di gruppo"

    Public Shared Sub AssegnaId(e As LiquidazioneIvaDiGruppo)
        LiquidazioneIvaDiGruppoDM.AssegnaId(e)
    End Sub

    ''' <summary>
    ''' Derives PaginaFinale from the printed page count: PaginaIniziale 5 with 3 pages gives 5 + 3
    ''' - 1 = 7. It then stores that value in U_PaginaFine of the saved record whose Code equals Id,
    ''' so the record must already exist under that Id. The next settlement's first page is read
    ''' from this value plus one in GetPaginaIniziale.
    ''' </summary>
    Public Shared Sub AggiornaPaginaFinale(liqIvaGrp As LiquidazioneIvaDiGruppo, totalePagine As Integer)
        liqIvaGrp.PaginaFinale = totalePagine + liqIvaGrp.PaginaIniziale - 1
        Dim gs As GeneralService = Context.Company.GetCompanyService().GetGeneralService("BRABENEX_LiqIvaGrp")
        Dim gd As GeneralData
        Dim gdp As GeneralDataParams = gs.GetDataInterface(GeneralServiceDataInterfaces.gsGeneralDataParams)
        gdp.SetProperty("Code", liqIvaGrp.Id)
        gd = gs.GetByParams(gdp)
        gd.SetProperty("U_PaginaFine", liqIvaGrp.PaginaFinale)
        gs.Update(gd)
    End Sub

    ''' <summary>
    ''' Builds a new settlement in memory only; nothing is written to the database here.
    ''' </summary>
    Public Shared Function CalcolaLiquidazioneIvaDiGruppo(periodo As String, anno As Integer) As LiquidazioneIvaDiGruppo
        Dim liqIvaGrp As New LiquidazioneIvaDiGruppo()

        Dim dataInizialePeriodoStampa As DateTime = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno)
        Dim dataFinalePeriodoStampa As DateTime = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo, anno)

        liqIvaGrp.Anno = anno
        liqIvaGrp.Periodo = periodo

        FillCreditiPrecedenti(liqIvaGrp)
        ' The annual period sums the year's saved settlements, while other periods read each
        ' member's figures live.
        If ServiziStampeFiscali.GetPeriodo(periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            FillLiquidazioneAnnuale(liqIvaGrp)
        Else
            FillLiquidazione(liqIvaGrp)
        End If

        ' Companies are ordered by business name, so the parent is not necessarily the first row
        ' of the report.
        liqIvaGrp.ElencoSocieta = liqIvaGrp.ElencoSocieta.OrderBy(Function(s) s.RagioneSociale).ToList

        ' Because this settlement is not saved yet, GetLast inside GetPaginaIniziale returns the
        ' settlement before it.
        liqIvaGrp.PaginaIniziale = GetPaginaIniziale(dataInizialePeriodoStampa, periodo)

        Return liqIvaGrp
    End Function

    'Ultima pagina in ordine di anno e periodo che debba essere calcolata, la cui liquidazione debba cioè essere modificabile/eliminabile
    Public Shared Function IsUltimaPaginaModificabile(liqIvaGrp As LiquidazioneIvaDiGruppo) As Boolean
        ' Annual settlements are never the modifiable last page; other settlements are only when
        ' they are the most recent one saved.
        If ServiziStampeFiscali.GetPeriodo(liqIvaGrp.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Return False
        End If

        If IsUltimaLiquidazioneInAssoluto(liqIvaGrp) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' True when no group settlement has been saved at all.
    ''' </summary>
    Private Shared Function IsPrimaLiquidazioneInAssoluto() As Boolean
        Return TypeOf GetLast() Is LiquidazioneIvaDiGruppoSconosciuta
    End Function

    ''' <summary>
    ''' Compares by Id, so the settlement passed in must carry the Id it was saved with; with
    ''' nothing saved the result is False.
    ''' </summary>
    Private Shared Function IsUltimaLiquidazioneInAssoluto(liqIvaGrp As LiquidazioneIvaDiGruppo) As Boolean
        Dim ultimaLiqIvaGrp = GetLast()
        If TypeOf ultimaLiqIvaGrp Is LiquidazioneIvaDiGruppoSconosciuta Then
            Return False
        End If
        Return ultimaLiqIvaGrp.Id = liqIvaGrp.Id
    End Function

    Private Shared Sub FillCreditiPrecedenti(liqIvaGrp As LiquidazioneIvaDiGruppo)
        ' The properties are passed ByRef, so Visual Basic copies the values computed by
        ' GetCreditiPrecedenti back into AnnoPrecedenteCredito and PeriodoPrecedenteCredito after
        ' the call.
        GetCreditiPrecedenti(liqIvaGrp.Anno, liqIvaGrp.Periodo, liqIvaGrp.AnnoPrecedenteCredito, liqIvaGrp.PeriodoPrecedenteCredito)
    End Sub

    Private Shared Function GetPaginaIniziale(dataInizialePeriodoStampa As DateTime, codicePeriodo As String) As Integer
        Dim periodo As EnumModalitaIVA = ServiziStampeFiscali.GetPeriodo(codicePeriodo).TipoPeriodo

        ' A non-annual period starting in January restarts numbering at page 1. Otherwise
        ' numbering continues from the last saved settlement's PaginaFinale, or, with none saved,
        ' from the configured UltimaPaginaPrecedente: 40 gives page 41.
        If (dataInizialePeriodoStampa.Month = 1) AndAlso (periodo <> EnumModalitaIVA.Annuale) Then 'I periodi annuali possono cominciare da gennaio
            Return 1
        Else
            Dim liqIvaGrpPrecedente = GetLast()
            If TypeOf liqIvaGrpPrecedente Is LiquidazioneIvaDiGruppoSconosciuta Then
                Return Context.ParametriLiquidazioneIvaDiGruppo.UltimaPaginaPrecedente + 1
            End If

            ' For the annual period, numbering continues from the last settlement of the same year
            ' instead of the overall last one.
            If periodo = EnumModalitaIVA.Annuale Then
                liqIvaGrpPrecedente = GetLastByAnno(dataInizialePeriodoStampa.Year)
            End If

            Return liqIvaGrpPrecedente.PaginaFinale + 1
        End If
    End Function

#Region "Periodi intermedi"

    ''' <summary>
    ''' The parent company's row comes from its own VAT settlement for the same year and period;
    ''' without one the row is flagged as missing and its amounts are left unset.
    ''' </summary>
    Private Shared Sub FillLiquidazione(liqIvaGrp As LiquidazioneIvaDiGruppo)
        Dim liqIvaPeriodoCorrente As LiquidazioneIVA = ServiziLiquidazioneIva.GetByKey(liqIvaGrp.Anno, liqIvaGrp.Periodo)

        Dim socCorrente As New LiquidazioneIvaDiGruppo.Societa()
        socCorrente.NomeDatabase = Context.Company.CompanyDB
        socCorrente.RagioneSociale = Context.B1Params.NomeAzienda
        If TypeOf (liqIvaPeriodoCorrente) Is LiquidazioneIvaSconosciuta Then
            socCorrente.LiquidazioneIvaPresente = False
        Else
            socCorrente.LiquidazioneIvaPresente = True
            socCorrente.ImportoIvaDebito = liqIvaPeriodoCorrente.TotaleImpostaDebito
            socCorrente.ImportoIvaCredito = liqIvaPeriodoCorrente.TotaleImpostaCredito
        End If
        liqIvaGrp.ElencoSocieta.Add(socCorrente)

        Dim dataInizialePeriodoStampa As DateTime = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(liqIvaGrp.Periodo, liqIvaGrp.Anno)
        ' A subsidiary is included when the period's start date falls inside its membership
        ' window, both ends inclusive. Each included subsidiary is queried over the Service Layer,
        ' and nothing here catches errors, so one failing subsidiary aborts the whole calculation.
        For Each socControllata In Context.ParametriLiquidazioneIvaDiGruppo.SocietaControllate
            If socControllata.DataInizioAdesione <= dataInizialePeriodoStampa AndAlso socControllata.DataFineAdesione >= dataInizialePeriodoStampa Then
                socCorrente = New LiquidazioneIvaDiGruppo.Societa()
                socCorrente.NomeDatabase = socControllata.NomeDatabase
                FillDatiSocietaControllata(liqIvaGrp.Anno, liqIvaGrp.Periodo, socControllata, socCorrente)
                liqIvaGrp.ElencoSocieta.Add(socCorrente)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Logs into the subsidiary database with its stored user and decrypted password. It reads the
    ''' company name, confirms the company is configured as a subsidiary, and reads the amounts
    ''' transferred to the parent for the period. Every asynchronous call is waited on
    ''' synchronously.
    ''' </summary>
    Private Shared Sub FillDatiSocietaControllata(anno As Integer, periodo As String, parSocControllata As ParametriLiquidazioneIvaDiGruppo.SocietaControllata, ByRef socLiqGrp As LiquidazioneIvaDiGruppo.Societa)
        Dim baseUrl = Context.RingParams.ServiceLayer.BaseUrl

        Using connection As ServiceLayerConnection = ConnectionHelper.BuildNewConnection(Context.RingParams.ServiceLayer, parSocControllata.CodiceUtenteB1, ServiziParametriLiquidazioneIvaDiGruppo.DecriptaPasswordB1(parSocControllata.PasswordB1), parSocControllata.NomeDatabase)
            connection.LoginAsync().GetAwaiter().GetResult()
            ' The Finally block logs out on every path, including the early Return and the
            ' ValidationException, before Using disposes the connection.
            Try
                Dim companyServiceClient As New ServiceLayerClient.Clients.CompanyServiceClient(connection)
                Dim companyInfo As ServiceLayerClient.Models.CompanyService.CompanyInfoResponse = companyServiceClient.GetCompanyInfoAsync().GetAwaiter().GetResult()
                socLiqGrp.RagioneSociale = companyInfo.CompanyName

                'Controllo che la società controllata sia stata configurata come tale nella relativa parametrizzazione.
                'Potrebbe infatti essere stata erroneamente configurata nello script iniziale come parametrizzazione di un'unica azienda e non sia stata aggiornata dopo le modifiche apportate all'add-on.
                Dim tipoSocieta = New ParametriLiquidazioneIvaDiGruppoClient(connection).GetTipoSocietaAsync().GetAwaiter().GetResult()
                ' A missing or different company type stops the calculation with a
                ' ValidationException naming the company.
                If Not tipoSocieta.HasValue OrElse tipoSocieta.Value <> ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllata Then
                    Throw New ValidationException($"La società '{socLiqGrp.RagioneSociale}' non è configurata come società controllata nella relativa parametrizzazione.")
                End If

                Dim liqIva = New LiquidazioneIvaClient(connection).GetImportiTrasferitiAllaControllanteAsync(anno, periodo).GetAwaiter().GetResult()
                ' No settlement for the period: the row is kept but flagged as missing, which
                ' ValidaElencoSocieta later rejects.
                If liqIva Is Nothing Then
                    socLiqGrp.LiquidazioneIvaPresente = False
                    Return
                End If

                socLiqGrp.ImportoIvaDebito = liqIva.ImportoTrasferitoAllaControllanteCredito
                socLiqGrp.ImportoIvaCredito = liqIva.ImportoTrasferitoAllaControllanteDebito
                socLiqGrp.LiquidazioneIvaPresente = True

            Finally
                connection.LogoutAsync().GetAwaiter().GetResult()
            End Try
        End Using
    End Sub

#End Region

#Region "Periodi annuali"

    ''' <summary>
    ''' Each subsidiary's annual row is the sum of its rows in all non-annual group settlements
    ''' saved for the year, matched case-insensitively by database name. For example, debit 100 in
    ''' one period and 50 in another gives debit 150. The business name comes from the first period
    ''' in which the subsidiary appears. The parent is skipped in this sum and taken from its own
    ''' annual VAT settlement instead.
    ''' </summary>
    Private Shared Sub FillLiquidazioneAnnuale(liqIvaGrp As LiquidazioneIvaDiGruppo)
        Dim liquidazioniDiGruppoAnno As IList(Of LiquidazioneIvaDiGruppo) = GetByAnno(liqIvaGrp.Anno)

        'Solo liquidazioni intermedie
        Dim listaLiquidazioniPeriodiIntermedi As List(Of LiquidazioneIvaDiGruppo) = liquidazioniDiGruppoAnno.Where(Function(l) Not ServiziStampeFiscali.GetPeriodo(l.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale).ToList()

        For Each p In listaLiquidazioniPeriodiIntermedi
            For Each soc In p.ElencoSocieta
                If Not String.Equals(soc.NomeDatabase, Context.Company.CompanyDB, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim socInLista As LiquidazioneIvaDiGruppo.Societa = liqIvaGrp.ElencoSocieta.FirstOrDefault(Function(s) String.Equals(soc.NomeDatabase, s.NomeDatabase, StringComparison.InvariantCultureIgnoreCase))
                    If socInLista Is Nothing Then
                        Dim nuovaSoc As LiquidazioneIvaDiGruppo.Societa = New LiquidazioneIvaDiGruppo.Societa() With {.NomeDatabase = soc.NomeDatabase, .RagioneSociale = soc.RagioneSociale, _
                                                                                                                      .ImportoIvaDebito = soc.ImportoIvaDebito, .ImportoIvaCredito = soc.ImportoIvaCredito, _
                                                                                                                      .LiquidazioneIvaPresente = True}
                        liqIvaGrp.ElencoSocieta.Add(nuovaSoc)
                    Else
                        socInLista.ImportoIvaDebito += soc.ImportoIvaDebito
                        socInLista.ImportoIvaCredito += soc.ImportoIvaCredito
                    End If
                End If
            Next
        Next

        Dim liqIvaPeriodoCorrente As LiquidazioneIVA = ServiziLiquidazioneIva.GetByKey(liqIvaGrp.Anno, liqIvaGrp.Periodo)
        Dim socCorrente = New LiquidazioneIvaDiGruppo.Societa()
        socCorrente.NomeDatabase = Context.Company.CompanyDB
        socCorrente.RagioneSociale = Context.B1Params.NomeAzienda
        If TypeOf (liqIvaPeriodoCorrente) Is LiquidazioneIvaSconosciuta Then
            socCorrente.LiquidazioneIvaPresente = False
        Else
            socCorrente.LiquidazioneIvaPresente = True
            socCorrente.ImportoIvaDebito = liqIvaPeriodoCorrente.TotaleImpostaDebito
            socCorrente.ImportoIvaCredito = liqIvaPeriodoCorrente.TotaleImpostaCredito
        End If

        liqIvaGrp.ElencoSocieta.Add(socCorrente)

        ' This loop runs after the parent row is added, so every row, the parent's included,
        ' passes through SetDebitoCredito.
        For Each soc In liqIvaGrp.ElencoSocieta
            ServiziLiquidazioneIva.SetDebitoCredito(soc.ImportoIvaDebito, soc.ImportoIvaCredito, True) 'In assoluto
        Next
    End Sub

#End Region

#End Region

#Region "Report"

    ''' <summary>
    ''' Builds the report from one data row per company; the header parameters come from the company
    ''' administration info, plus the starting page.
    ''' </summary>
    Public Shared Function GetReport(liqIvaGrp As LiquidazioneIvaDiGruppo) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rpt As New rptLiquidazioneIvaDiGruppo()
        rpt.SetDataSource(BuildReportDto(liqIvaGrp))

        Dim ai = AddOn.GetAdminInfo()
        rpt.SetParameterValue("CompanyName", ai.CompanyName)
        rpt.SetParameterValue("CompanyAddress", ai.Address)
        rpt.SetParameterValue("PartitaIVA", ai.FederalTaxID)
        rpt.SetParameterValue("PaginaIniziale", liqIvaGrp.PaginaIniziale)

        Return rpt
    End Function

    ''' <summary>
    ''' Each row repeats the settlement-level totals and payment data next to one company's business
    ''' name and amounts; an empty company list gives no rows.
    ''' </summary>
    Private Shared Function BuildReportDto(liqIvaGrp As LiquidazioneIvaDiGruppo) As IList(Of DtoRptLiquidazioneIvaDiGruppo)
        Dim periodo = ServiziStampeFiscali.GetPeriodo(liqIvaGrp.Periodo)
        Dim dtos As New List(Of DtoRptLiquidazioneIvaDiGruppo)()

        For Each soc In liqIvaGrp.ElencoSocieta
            Dim dto As New DtoRptLiquidazioneIvaDiGruppo()
            dto.CodicePeriodo = liqIvaGrp.Periodo
            dto.DescrizionePeriodo = periodo.DesPeriodo
            dto.Anno = liqIvaGrp.Anno
            dto.PeriodoPrecedenteCredito = liqIvaGrp.PeriodoPrecedenteCredito
            dto.AnnoPrecedenteCredito = liqIvaGrp.AnnoPrecedenteCredito
            dto.SommaDebitoSocieta = liqIvaGrp.SommaDebitoSocieta
            dto.SommaCreditoSocieta = liqIvaGrp.SommaCreditoSocieta
            dto.TotaleSommaDebito = liqIvaGrp.TotaleSommaDebito
            dto.TotaleSommaCredito = liqIvaGrp.TotaleSommaCredito
            dto.TotaleImpostaDebito = liqIvaGrp.TotaleImpostaDebito
            dto.TotaleImpostaCredito = liqIvaGrp.TotaleImpostaCredito
            dto.ImportoPagato = liqIvaGrp.ImportoPagato
            ' The payment date is written as day/month/year text and left unset when there is no
            ' date.
            If liqIvaGrp.DataPagamento.HasValue Then
                dto.DataPagamento = liqIvaGrp.DataPagamento.Value.ToString("dd/MM/yyyy")
            End If
            dto.MotivoPagamento = liqIvaGrp.MotivoPagamento
            dto.UfficioImposte = liqIvaGrp.UfficioImposte
            dto.ModalitaPagamento = liqIvaGrp.ModalitaPagamento

            dto.SocRagioneSociale = soc.RagioneSociale
            dto.SocImportoIvaDebito = soc.ImportoIvaDebito
            dto.SocImportoIvaCredito = soc.ImportoIvaCredito

            dtos.Add(dto)
        Next

        Return dtos
    End Function

#End Region

End Class
