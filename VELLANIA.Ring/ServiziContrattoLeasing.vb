' Provides the service layer for leasing contracts, working through the SAPbobsCOM business
' objects and the DAL data managers. Valida and ValidaElimina check a contract before it is saved
' or deleted, and report the failing rule through one shared message. GetPianoAmmortamento fetches
' contracts through EseguiQuery, merges them with the per-year rows from the data layer, and fills
' each year's days, deductible share and deferred balance. The 2427 and OIC report classes call
' that plan once per contract and derive their figures from it. The deferral snapshot at a date,
' the installment-due summaries and the provisional journal voucher follow the same pattern: query
' the contracts, then fill or post the rows.
Imports VELLANIA.Common
Imports VELLANIA.Ring.DAL

Friend Class ServiziContrattoLeasing


    ''' <summary>
    ''' Shared by every caller and never cleared on success. It keeps the text of the most recent
    ''' failed check from Valida or ValidaElimina, so read it only right after one of them returns
    ''' False.
    ''' </summary>
    Private Shared _MessaggioValidazione As String = ""

    Public Shared ReadOnly Property MessaggioValidazione As String
        Get
            Return _MessaggioValidazione
        End Get
    End Property

#Region "Manutenzione"
    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, setting the message and
    ''' returning False. BP, start date, installment counts, periodic fee and leasing account are
    ''' required. VAT code and house bank are optional, but when given they must exist.
    ''' </summary>
    Public Shared Function Valida(e As BO.ContrattoLeasing) As Boolean

        ' A blank BP code fails here without any lookup. A non-blank code must be found by
        ' GetByKey on a BusinessPartners object.
        If String.IsNullOrWhiteSpace(e.CodiceBP) Then
            _MessaggioValidazione = "Indicare il BP."
            Return False
        Else
            Dim bp As SAPbobsCOM.BusinessPartners
            bp = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
            If Not bp.GetByKey(e.CodiceBP) Then
                _MessaggioValidazione = "BP non codificato."
                Return False
            End If
        End If

        If String.IsNullOrWhiteSpace(e.NumeroContratto) Then
            _MessaggioValidazione = "Indicare il numero di contratto."
            Return False
        End If

        ' A start date is treated as missing both when it is Date.MinValue and when
        ' AddOn.DateIsNull reports it as empty.
        If e.DataInizio = Date.MinValue OrElse AddOn.DateIsNull(e.DataInizio) Then
            _MessaggioValidazione = "Indicare la data di inizio."
            Return False
        End If

        ' The accepted range is 0 to 31 inclusive. A value of 0 passes, and no check is made
        ' against the length of a given month.
        If e.GiornoAddebito < 0 OrElse e.GiornoAddebito > 31 Then
            _MessaggioValidazione = "Giorno addebito non valido."
            Return False
        End If

        ' Only an exact zero is rejected here and in the two checks that follow. The values are
        ' not compared with each other.
        If e.NumeroRatePeriodiche = 0 Then
            _MessaggioValidazione = "Indicare il numero di rate periodiche."
            Return False
        End If

        If e.NumeroTotaleRate = 0 Then
            _MessaggioValidazione = "Indicare il numero totale di rate."
            Return False
        End If

        If e.ImportoCanonePeriodico = 0 Then
            _MessaggioValidazione = "Indicare importo canone periodico."
            Return False
        End If

        ' A VAT code is optional. An empty or whitespace code skips the lookup entirely.
        If Not String.IsNullOrWhiteSpace(e.CodiceIva) Then
            Dim vat As SAPbobsCOM.VatGroups
            vat = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)
            If Not vat.GetByKey(e.CodiceIva) Then
                _MessaggioValidazione = "IVA non codificata."
                Return False
            End If
        End If

        ' IdBanca is used directly as a condition, so the house-bank lookup runs only when its
        ' value converts to True. A value that converts to False skips the check.
        If e.IdBanca Then
            Dim hb As SAPbobsCOM.HouseBankAccounts
            hb = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
            If Not hb.GetByKey(e.IdBanca) Then
                _MessaggioValidazione = "Banca interna non codificata."
                Return False
            End If
        End If

        ' The leasing account is required. It must also exist in the chart of accounts, because
        ' GeneraPrimaNotaProvvisoria later posts to it.
        If String.IsNullOrWhiteSpace(e.ContoLeasing) Then
            _MessaggioValidazione = "Indicare il conto."
            Return False
        Else
            Dim aco As SAPbobsCOM.ChartOfAccounts
            aco = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oChartOfAccounts)
            If Not aco.GetByKey(e.ContoLeasing) Then
                _MessaggioValidazione = "Conto non codificato."
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Impedisce l' eliminazione in alcuni casi
    ''' </summary>
    Public Shared Function ValidaElimina(e As BO.ContrattoLeasing) As Boolean

        ' Uses the overload that has no year or date limit, so a single linked document of any
        ' year is enough to block deletion.
        If GetDocumentiProspetto(e.NumeroContratto).Any Then
            _MessaggioValidazione = "Eliminazione impossibile: esistono dei documenti associati al contratto."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Every contract listing in this class goes through this query. The callers set Concluso to
    ''' False only when they are asked to leave concluded contracts out.
    ''' </summary>
    Public Shared Function EseguiQuery(q As BO.ContrattoLeasingQuery) As IList(Of BO.ContrattoLeasing)
        Return DAL.ContrattoLeasingDM.EseguiQuery(q)
    End Function

    Public Shared Function GetByKey(numeroContratto As String) As BO.ContrattoLeasing
        Return DAL.ContrattoLeasingDM.GetByKey(numeroContratto)
    End Function

#End Region

    ''' <summary>
    ''' Changes a contract number in two places inside one company transaction: the contract record
    ''' held by the general service, and the documents that carry the old number. The in-memory
    ''' object is updated only after both writes have succeeded.
    ''' </summary>
    Public Shared Sub RinominaNumeroContratto(e As BO.ContrattoLeasing, nuovoNumeroContratto As String)

        ' Both writes below belong to this transaction. If either one throws, the catch block
        ' rolls the whole change back.
        Company.StartTransaction()

        Try

            Dim srv As SAPbobsCOM.GeneralService
            Dim dati As SAPbobsCOM.GeneralData
            Dim cmp As SAPbobsCOM.CompanyService

            cmp = Company.GetCompanyService()
            ' The contract is stored as a user-defined object reached through the general service,
            ' so it is updated with GetByParams and Update rather than with a typed business
            ' object.
            srv = cmp.GetGeneralService("BRABENEX_ContrLeasin")

            Dim chiavi As SAPbobsCOM.GeneralDataParams
            chiavi = srv.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralDataParams)
            ' The record is located by its Code key, which is taken from e.Id and not from the
            ' contract number being changed.
            chiavi.SetProperty("Code", e.Id)
            dati = srv.GetByParams(chiavi)
            dati.SetProperty("U_NumContratto", nuovoNumeroContratto)
            srv.Update(dati)

            ' Receives the old number from e.NumeroContratto, which has not been overwritten yet.
            ' Swapping this line with the next one would pass the new number twice.
            DAL.DocumentoDM.RinominaNumeroContrattoLeasing(e.NumeroContratto, nuovoNumeroContratto)

            e.NumeroContratto = nuovoNumeroContratto

            Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)

        Catch ex As Exception
            ' Rolls back only if the transaction is still open, then rethrows with the original
            ' stack trace.
            If Company.InTransaction Then
                Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            End If
            Throw
        End Try

    End Sub

#Region "Prospetto Leasing"

    ''' <summary>
    ''' Builds the yearly amortization plan: one row per contract per year, from the first plan year
    ''' to the year the contract ends. Existing rows from the data layer are reused and completed,
    ''' and missing years are added. Each row's deferred amount (RiscontoAnno) becomes the next
    ''' year's MaxicanoneAnno, so years must be processed in ascending order.
    ''' </summary>
    Public Shared Function GetPianoAmmortamento(codiceBP As String, numeroContratto As String, includiContrattiConclusi As Boolean) As IList(Of BO.DtoProspettoLeasing)

        Dim Prospetto As IList(Of BO.DtoProspettoLeasing) = Nothing
        Dim Contratti As IList(Of BO.ContrattoLeasing)

        Dim GiorniAnnoProspetto As Integer
        Dim GiorniAnnoContrattoAttuale As Integer
        Dim DataAnno As Date
        Dim ProspettoLaData As BO.DtoProspettoLeasing
        Dim ProspettoAnnoPrecedente As BO.DtoProspettoLeasing = Nothing
        Dim GiorniAnnoFineContratto As Integer

        Dim bp As SAPbobsCOM.BusinessPartners
        bp = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

        Dim q As New BO.ContrattoLeasingQuery With {.CodiceBP = codiceBP,
            .NumeroContratto = numeroContratto}

        If Not includiContrattiConclusi Then
            q.Concluso = False
        End If

        Contratti = EseguiQuery(q)

        ' Loads the stored rows for all matching contracts at once. The loop fills or creates rows
        ' in this list, so it must be a list that accepts Add.
        Prospetto = DAL.ProspettoLeasingDM.GetProspettoLeasing(Contratti.Select(Function(c) c.NumeroContratto), Nothing, True)

        For Each vContratto As BO.ContrattoLeasing In Contratti

#Region "Giorni per anno"
            ' Calcolo i GIORNI dell'anno effettivo del contratto
            ' ==================================================
            Dim fineAnnoContratto As Date = New Date(vContratto.DataInizio.Year, 12, 31)
            ' Counts days from the start date to 31 December of that year, inclusive. For a start
            ' on 1 July 2023 that is 183 + 1 = 184.
            GiorniAnnoContrattoAttuale = (fineAnnoContratto - vContratto.DataInizio).Days + 1


            ' When the contract is signed in the start year, the plan begins at the start date and
            ' the first year gets the start-year days. Otherwise the plan begins in the signing
            ' year, and that first year gets 0 days.
            If vContratto.DataInizio.Year = vContratto.DataContratto.Year Then
                DataAnno = vContratto.DataInizio ' usato per salvare i dati <Prospetto>
                GiorniAnnoProspetto = GiorniAnnoContrattoAttuale ' usato per mettere i valori global. x calcolo del valorePeriodico annuale
            Else
                DataAnno = vContratto.DataContratto
                GiorniAnnoProspetto = 0
            End If


            ' !! CALCOLO DEI GIORNI PER L'ULTIMO ANNO DEL CONTRATTO
            ' SERVE PER STABILIRE IL NUMERO DI GIORNI ANNO PER IL RISCONTO
            ' ============================================================
            Dim fineAnnoFineContratto As Date = New Date(vContratto.DataFineContratto.Year, 1, 1)
            ' Counts days from 1 January of the end year to the end date, inclusive. An end on 31
            ' March 2027 gives 89 + 1 = 90.
            GiorniAnnoFineContratto = (vContratto.DataFineContratto - fineAnnoFineContratto).Days + 1

#End Region

            ' Ciclo i prospetti dei contratti x anno
            ' ==============================================================
            For Anno As Integer = DataAnno.Year To vContratto.DataFineContratto.Year

                ' cerco item anno
                ProspettoLaData = (From D In Prospetto
                               Where D.NumeroContratto = vContratto.NumeroContratto And D.Anno = Anno).FirstOrDefault
                ' se l'item dell'anno non esiste devo CREARE UN NUOVO ITEM
                If ProspettoLaData Is Nothing Then
                    ' A year with no stored row gets a new DTO. Its ImportoCanoniAnno is never set
                    ' in this method, so for such a row it keeps the DTO's default.
                    ProspettoLaData = New BO.DtoProspettoLeasing
                    Prospetto.Add(ProspettoLaData)
                End If
                ' The sort keys are set on every row. Later years blank the visible BP and
                ' contract fields, but still sort together under their contract.
                ProspettoLaData.CodiceBP_Sort = vContratto.CodiceBP
                ProspettoLaData.NumeroContratto_Sort = vContratto.NumeroContratto

                ' + GIORNI DELL'ANNO EFFETTIVO DEL CONTRATTO
                If Anno = DataAnno.Year Then
                    ProspettoLaData.CodiceBP = vContratto.CodiceBP
                    ' -- recuper le ragione sociale
                    If bp.GetByKey(vContratto.CodiceBP) Then
                        ProspettoLaData.RagioneSociale = bp.CardName
                    End If
                    ProspettoLaData.NumeroContratto = vContratto.NumeroContratto

                    ProspettoLaData.DataInizio = vContratto.DataInizio

                    ProspettoLaData.NumeroRatePeriodiche = vContratto.NumeroRatePeriodiche
                    ProspettoLaData.NumeroTotaleRate = vContratto.NumeroTotaleRate
                    ProspettoLaData.ImportoCanoneAnticipato = vContratto.ImportoCanoneAnticipatoConIvaIndetraibile
                    ProspettoLaData.ImportoCanonePeriodico = vContratto.ImportoCanonePeriodicoConIvaIndetraibile
                    ProspettoLaData.CanoneDeducibileGiornaliero = vContratto.CanoneDeducibileGiornalieroConIvaIndetraibile

                    ProspettoLaData.MaxicanoneAnno = vContratto.ImportoCanoneAnticipatoConIvaIndetraibile

                    ProspettoLaData.ContrattoConcluso = vContratto.ContrattoConcluso
                Else
                    ' ANNI SUCCESSIVI
                    ProspettoLaData.CodiceBP = ""
                    ProspettoLaData.RagioneSociale = ""
                    ProspettoLaData.NumeroContratto = ""
                    ' Carries forward the previous year's deferred balance.
                    ' ProspettoAnnoPrecedente is read only in later years of the same contract,
                    ' because the first year of each contract always takes the branch above.
                    ProspettoLaData.MaxicanoneAnno = ProspettoAnnoPrecedente.RiscontoAnno
                End If ' Anno = DataAnno.Year

                ' GIORNI DELL'ANNO
                ' ===========================================================
                Select Case Anno


                    ' PRIMO ANNO DEL CONTRATTO
                    Case DataAnno.Year
                        ' Select Case takes the first matching case. When the plan starts and ends
                        ' in the same year, that year gets GiorniAnnoProspetto, not
                        ' GiorniAnnoFineContratto.
                        ProspettoLaData.GiorniAnno = GiorniAnnoProspetto

                        ' ULTIMO ANNO DEL CONTRATTO
                    Case vContratto.DataFineContratto.Year
                        ' Il NUMERO DI GIORNI è dato dalla differenza delle date contratto
                        ProspettoLaData.GiorniAnno = GiorniAnnoFineContratto

                        ' Altri anni
                        ' applicato nel caso in cui DataContratto è un anno precedente al primo anno installazione
                    Case Else
                        ' This applies when the plan begins in an earlier signing year: the start
                        ' year then falls into Case Else and gets its partial days. Example:
                        ' signed 2022, start 1 July 2023, end 31 March 2027 gives 2022 = 0, 2023 =
                        ' 184, 2024 = 366, 2025 and 2026 = 365, 2027 = 90.
                        If Not (vContratto.DataInizio.Year = vContratto.DataContratto.Year) And Anno = vContratto.DataInizio.Year Then
                            ProspettoLaData.GiorniAnno = GiorniAnnoContrattoAttuale
                        Else
                            ' Measures the full calendar year, so a leap year gives 366 and any
                            ' other year gives 365.
                            ProspettoLaData.GiorniAnno = (New Date(Anno, 12, 31) - New Date(Anno, 1, 1)).Days + 1
                        End If

                End Select

                ' DEDUCIBILE
                ' ============================================================
                ProspettoLaData.DeducibileAnno = ProspettoLaData.GiorniAnno * vContratto.CanoneDeducibileGiornalieroConIvaIndetraibile

                ProspettoLaData.Anno = Anno
                ' TotaleAnno adds the amount carried forward to the installments already recorded
                ' for that year. Example: 10000 + 2000 = 12000.
                ProspettoLaData.TotaleAnno = ProspettoLaData.MaxicanoneAnno + ProspettoLaData.ImportoCanoniAnno
                ' The part not deducted this year is deferred to the next. Example: 12000 - 184 ×
                ' 30 = 12000 - 5520 = 6480, which becomes next year's MaxicanoneAnno.
                ProspettoLaData.RiscontoAnno = ProspettoLaData.TotaleAnno - ProspettoLaData.DeducibileAnno
                ' Interest is prorated on the same day count as the deductible share, so a 0-day
                ' signing year carries no interest.
                ProspettoLaData.InteresseForfettario = vContratto.InteresseForfettarioGiornaliero * ProspettoLaData.GiorniAnno

                ProspettoAnnoPrecedente = ProspettoLaData

            Next ' Anno
        Next ' contratto

        ' Returns a new list ordered by BP, then contract, then year. Rows whose sort keys the
        ' loop did not set keep their default values and sort among the rest.
        Prospetto = (From D In Prospetto Order By D.CodiceBP_Sort, D.NumeroContratto_Sort, D.Anno).ToList

        Return Prospetto

    End Function

    ''' <summary>
    ''' Mostra il riepilogo rateo/risconto 
    ''' ad una data precedente rispetto a quella del contratto
    ''' prendendo le informazioni dal PIANO DI AMMORTAMENTO
    ''' </summary>
    Public Shared Function GetProspettoRiscontoAllaData(codiceBP As String, numeroContratto As String, data As Date, includiContrattiConclusi As Boolean) As IList(Of BO.DtoProspettoLeasing)

        ' Gives one snapshot row per contract as of a date. Days run from the start date to the
        ' earlier of the given date and the contract end, and the full advance fee is used as the
        ' starting amount. Unlike the plan, rows are matched on contract number only, not on year.
        Dim Prospetto As IList(Of BO.DtoProspettoLeasing) = Nothing
        Dim ProspettoLaData As BO.DtoProspettoLeasing
        Dim Contratti As IList(Of BO.ContrattoLeasing)


        Dim bp As SAPbobsCOM.BusinessPartners
        bp = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

        Dim q As New BO.ContrattoLeasingQuery With {.CodiceBP = codiceBP,
            .NumeroContratto = numeroContratto}

        If Not includiContrattiConclusi Then
            q.Concluso = False
        End If

        Contratti = EseguiQuery(q)

        ' Unlike the plan call, this passes the cut-off date and False, so the stored rows, and
        ' with them ImportoCanoniAnno, reflect the data up to that date.
        Prospetto = DAL.ProspettoLeasingDM.GetProspettoLeasing(Contratti.Select(Function(c) c.NumeroContratto), data, False)

        Dim NumeroGiorniAnno As Integer
        Dim AnnoCorrente As Date

        ' AnnoCorrente caps the snapshot at the contract end. A date after the end counts only the
        ' days up to the end date.
        For Each contratto As BO.ContrattoLeasing In Contratti

            ' Prendo il numero dell'anno fotografato, 
            ' se libero prendo la DATA
            ' =====================================
            AnnoCorrente = {data, contratto.DataFineContratto}.Min

            ' Calcolo i GIORNI DELL'ANNO (nel caso di installazione ad un anno diverso dell'inziale "contratto.DataFineContratto")
            ' =======================================================================================================
            NumeroGiorniAnno = (AnnoCorrente - contratto.DataInizio).Days + 1
            ' A date before the start gives a negative count, which is clamped to 0. Example:
            ' start 1 July 2023 and date 1 June 2023 gives -30 + 1 = -29, so 0.
            If NumeroGiorniAnno < 0 Then
                NumeroGiorniAnno = 0
            End If

            ' cerco item dell'anno
            ProspettoLaData = (From D In Prospetto
                                        Where D.NumeroContratto = contratto.NumeroContratto).FirstOrDefault
            ' se l'item non esiste devo CREARE UN NUOVO ITEM
            If ProspettoLaData Is Nothing Then
                ' A contract with no stored row still gets a snapshot row, with ImportoCanoniAnno
                ' left at the DTO default.
                ProspettoLaData = New BO.DtoProspettoLeasing
                Prospetto.Add(ProspettoLaData)
            End If

            ProspettoLaData.CodiceBP_Sort = contratto.CodiceBP
            ProspettoLaData.NumeroContratto_Sort = contratto.NumeroContratto

            ProspettoLaData.CodiceBP = contratto.CodiceBP

            ProspettoLaData.NumeroContratto = contratto.NumeroContratto

            ' recupero la ragione sociale
            If bp.GetByKey(contratto.CodiceBP) Then
                ProspettoLaData.RagioneSociale = bp.CardName
            End If

            ProspettoLaData.DataInizio = contratto.DataInizio

            ProspettoLaData.NumeroRatePeriodiche = contratto.NumeroRatePeriodiche
            ProspettoLaData.NumeroTotaleRate = contratto.NumeroTotaleRate
            ProspettoLaData.ImportoCanoneAnticipato = contratto.ImportoCanoneAnticipatoConIvaIndetraibile
            ' Questa è la parte del maxicanone che resta in Risconto e che è passato agli anni successivi
            ProspettoLaData.MaxicanoneAnno = contratto.ImportoCanoneAnticipatoConIvaIndetraibile
            ProspettoLaData.ImportoCanonePeriodico = contratto.ImportoCanonePeriodicoConIvaIndetraibile
            ProspettoLaData.CanoneDeducibileGiornaliero = contratto.CanoneDeducibileGiornalieroConIvaIndetraibile
            ProspettoLaData.ContrattoConcluso = contratto.ContrattoConcluso

            ProspettoLaData.GiorniAnno = NumeroGiorniAnno
            ' Deductible days here span the whole period since the start, across years. Example:
            ' start 1 July 2023 to 31 March 2024 gives 274 + 1 = 275 days.
            ProspettoLaData.DeducibileAnno = NumeroGiorniAnno * contratto.CanoneDeducibileGiornalieroConIvaIndetraibile

            ProspettoLaData.TotaleAnno = ProspettoLaData.MaxicanoneAnno + ProspettoLaData.ImportoCanoniAnno
            ProspettoLaData.RiscontoAnno = ProspettoLaData.TotaleAnno - ProspettoLaData.DeducibileAnno

            ' Interest counts only days within the year of AnnoCorrente. In the start year that
            ' equals NumeroGiorniAnno; in later years it runs from 1 January.
            If AnnoCorrente.Year = contratto.DataInizio.Year Then
                ProspettoLaData.InteresseForfettario = contratto.InteresseForfettarioGiornaliero * NumeroGiorniAnno
            Else
                ' Example: a snapshot at 31 March 2024 gives 90 + 1 = 91 days of interest, while
                ' the deductible share above covers 275 days.
                ProspettoLaData.InteresseForfettario = contratto.InteresseForfettarioGiornaliero * ((AnnoCorrente - New Date(AnnoCorrente.Year, 1, 1)).Days + 1)
            End If

        Next

        ' Anno is not assigned in this method, so the year key only orders rows that already
        ' carried it from the data layer.
        Prospetto = (From D In Prospetto Order By D.CodiceBP_Sort, D.NumeroContratto_Sort, D.Anno).ToList

        Return Prospetto

    End Function

#Region "Prospetto Scadenze"

    ''' <summary>
    ''' Fills both outputs from one query. The per-year summary is derived from the per-contract
    ''' list, so the per-contract list has to be built first.
    ''' </summary>
    Public Shared Sub GetProspettoRateInScadenza(codiceBP As String, numeroContratto As String, data As Date?, includiContrattiConclusi As Boolean, ByRef prospettoPerContratto As IList(Of BO.DtoProspettoScadenzeLeasing), ByRef prospettoPerAnno As IList(Of BO.DtoProspettoScadenzeLeasingPerAnno))
        prospettoPerContratto = GetProspettoRateInScadenzaPerContratto(codiceBP, numeroContratto, data, includiContrattiConclusi)
        prospettoPerAnno = GetProspettoRateInScadenzaPerAnno(prospettoPerContratto)
    End Sub

    ''' <summary>
    ''' For each contract, gives one row per year from the start year to the end year, an optional
    ''' buyout row and a closing total row. It returns a new empty list, without calling the data
    ''' layer, when no contract matches.
    ''' </summary>
    Private Shared Function GetProspettoRateInScadenzaPerContratto(codiceBP As String, numeroContratto As String, data As Date?, includiContrattiConclusi As Boolean) As IList(Of BO.DtoProspettoScadenzeLeasing)
        Dim prospetto As IList(Of BO.DtoProspettoScadenzeLeasing)
        Dim item As BO.DtoProspettoScadenzeLeasing

        Dim bp As SAPbobsCOM.BusinessPartners
        bp = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

        Dim vat As SAPbobsCOM.VatGroups
        vat = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)

        Dim q As New BO.ContrattoLeasingQuery With {
            .CodiceBP = codiceBP,
            .NumeroContratto = numeroContratto
        }

        If Not includiContrattiConclusi Then
            q.Concluso = False
        End If

        Dim contratti As IList(Of BO.ContrattoLeasing) = EseguiQuery(q)

        If contratti.Any Then

            ' Stored rows supply NumeroDocumentiRicevutiAnno, the installments already invoiced,
            ' which is subtracted below.
            prospetto = DAL.ProspettoLeasingDM.GetProspettoRateInScadenza(contratti.Select(Function(c) c.NumeroContratto), data)

            For Each contratto In contratti

                Dim numeroRateAnni As Integer = 0

                ' Unlike the plan, the years start at DataInizio, not at the signing date.
                For anno As Integer = contratto.DataInizio.Year To contratto.DataFineContratto.Year

                    item = (From p In prospetto Where p.NumeroContratto = contratto.NumeroContratto And p.Anno = anno).FirstOrDefault

                    If item Is Nothing Then
                        item = New BO.DtoProspettoScadenzeLeasing
                        prospetto.Add(item)
                    End If

                    item.CodiceBP_Sort = contratto.CodiceBP
                    item.NumeroContratto_Sort = contratto.NumeroContratto

                    If anno = contratto.DataInizio.Year Then
                        item.CodiceBP = contratto.CodiceBP
                        If bp.GetByKey(contratto.CodiceBP) Then
                            item.RagioneSociale = bp.CardName
                        End If
                        item.NumeroContratto = contratto.NumeroContratto
                        item.NumeroRatePeriodiche = contratto.NumeroRatePeriodiche
                        item.ImportoCanonePeriodico = contratto.ImportoCanonePeriodico
                        item.ValoreBene = contratto.ValoreBene
                        item.ContrattoConcluso = contratto.ContrattoConcluso
                    Else
                        item.CodiceBP = ""
                        item.RagioneSociale = ""
                        item.NumeroContratto = ""
                    End If

                    ' The first year takes NumeroRatePrimoAnno and middle years take
                    ' NumeroRateAnnuali, both added to a running count. The last year takes
                    ' whatever is left. Example: 36 installments, 6 in the first year and 12 per
                    ' year over 2023 to 2026 gives 6, 12, 12, then 36 - 30 = 6. A single-year
                    ' contract matches the first case.
                    Select Case anno
                        Case contratto.DataInizio.Year
                            item.NumeroRateAnnuali = contratto.NumeroRatePrimoAnno
                            numeroRateAnni += item.NumeroRateAnnuali
                        Case contratto.DataFineContratto.Year
                            item.NumeroRateAnnuali = contratto.NumeroRatePeriodiche - numeroRateAnni
                        Case Else
                            item.NumeroRateAnnuali = contratto.NumeroRateAnnuali
                            numeroRateAnni += item.NumeroRateAnnuali
                    End Select

                    item.Anno = anno
                    item.Anno_Sort = anno
                    ' Installments still due equal that year's expected count minus the documents
                    ' already received for the year.
                    item.NumeroRateInScadenzaAnno = item.NumeroRateAnnuali - item.NumeroDocumentiRicevutiAnno
                    ' Uses ImportoCanonePeriodico without the non-deductible VAT, unlike the plan,
                    ' which uses the ConIvaIndetraibile amounts.
                    item.ImponibileInScadenzaAnno = item.NumeroRateInScadenzaAnno * contratto.ImportoCanonePeriodico
                    If Not String.IsNullOrWhiteSpace(contratto.CodiceIva) Then
                        If vat.GetByKey(contratto.CodiceIva) Then
                            ' Applies the rate of the VAT group's current line and rounds to 2
                            ' decimals. Example: 6 × 500 = 3000 taxable at 22 gives 3000 × 122 /
                            ' 100 = 3660.00. Without a VAT code, or when the lookup fails, the
                            ' gross total is left unchanged.
                            item.TotaleIvatoInScadenzaAnno = Math.Round(item.ImponibileInScadenzaAnno * ((100 + CDec(vat.VatGroups_Lines.Rate)) / 100), 2)
                        End If
                    End If

                Next

                ' A non-zero buyout value adds a separate row labelled in RagioneSociale, in the
                ' year of DataRiscatto. Because Anno is set, it sorts among the year rows and
                ' counts in the per-year summary.
                If contratto.ValoreRiscatto <> 0 Then

                    item = New BO.DtoProspettoScadenzeLeasing With {
                        .CodiceBP_Sort = contratto.CodiceBP,
                        .NumeroContratto_Sort = contratto.NumeroContratto,
                        .Anno = contratto.DataRiscatto.Year
                    }
                    item.Anno_Sort = item.Anno

                    item.RagioneSociale = "RISCATTO:"
                    item.ImponibileInScadenzaAnno = contratto.ValoreRiscatto
                    If Not String.IsNullOrWhiteSpace(contratto.CodiceIva) Then
                        If vat.GetByKey(contratto.CodiceIva) Then
                            item.TotaleIvatoInScadenzaAnno = Math.Round(item.ImponibileInScadenzaAnno * ((100 + CDec(vat.VatGroups_Lines.Rate)) / 100), 2)
                        End If
                    End If

                    prospetto.Add(item)

                End If

                ' The total row uses Anno_Sort 9999 so it sorts after every year row of its
                ' contract. Its Anno is not set.
                item = New BO.DtoProspettoScadenzeLeasing With {
                    .CodiceBP_Sort = contratto.CodiceBP,
                    .NumeroContratto_Sort = contratto.NumeroContratto,
                    .Anno_Sort = 9999
                }
                item.RagioneSociale = "TOTALE:"
                ' The sums cover every row of this contract added so far, including the buyout
                ' row. They are taken before the total row itself is added.
                item.ImponibileInScadenzaAnno = (From d In prospetto Where d.NumeroContratto_Sort = contratto.NumeroContratto).Sum(Function(d) d.ImponibileInScadenzaAnno)
                item.TotaleIvatoInScadenzaAnno = (From d In prospetto Where d.NumeroContratto_Sort = contratto.NumeroContratto).Sum(Function(d) d.TotaleIvatoInScadenzaAnno)
                prospetto.Add(item)

            Next

            ' Orders by BP, then contract, then Anno_Sort, so each contract's years, buyout and
            ' total appear together.
            prospetto = (From D In prospetto Order By D.CodiceBP_Sort, D.NumeroContratto_Sort, D.Anno_Sort).ToList

            Return prospetto

        End If

        Return New List(Of BO.DtoProspettoScadenzeLeasing)

    End Function

    Private Shared Function GetProspettoRateInScadenzaPerAnno(prospetto As IList(Of BO.DtoProspettoScadenzeLeasing)) As IList(Of BO.DtoProspettoScadenzeLeasingPerAnno)
        ' Rows labelled as totals are excluded, so each amount is counted once. Buyout rows stay
        ' in and are grouped under their year.
        Dim gruppi = From Prs In prospetto
                     Where Prs.RagioneSociale <> "TOTALE:"
                     Order By Prs.Anno
                     Group By Prs.Anno Into Gruppo = Group

        ' Gives one summary per year across all contracts, ordered by year, with taxable and gross
        ' amounts summed from the grouped rows.
        Dim prospettoPerAnno = From g In gruppi
                               Select New BO.DtoProspettoScadenzeLeasingPerAnno With {
                               .Anno = g.Anno,
                               .ImponibileInScadenza = g.Gruppo.Sum(Function(o) o.ImponibileInScadenzaAnno),
                               .TotaleIvatoInScadenza = g.Gruppo.Sum(Function(o) o.TotaleIvatoInScadenzaAnno)
                               }

        Return prospettoPerAnno.ToList
    End Function

#End Region

    ''' <summary>
    ''' Shortcut with no year or date limit, used by ValidaElimina.
    ''' </summary>
    Public Shared Function GetDocumentiProspetto(numeroContratto As String) As IList(Of BO.DtoDocumentoLeasing)
        Return GetDocumentiProspetto(numeroContratto, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Passes the contract number and the optional year and end-date filters to the data layer
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetDocumentiProspetto(numeroContratto As String, anno As Integer?, dataA As Date?) As IList(Of BO.DtoDocumentoLeasing)
        Return DAL.ProspettoLeasingDM.GetDocumentiProspetto(numeroContratto, anno, dataA)
    End Function

#End Region

#Region "Prima Nota Provvisoria"

    ''' <summary>
    ''' Closing entry: a positive deferral lands in Dare.
    ''' </summary>
    Public Shared Sub GeneraPrimaNotaProvvisoriaChiusura(data As Date, serie As Integer, contoRisconto As String, contoRateo As String, contratti As IList(Of BO.DtoProspettoLeasing))
        PrimaNotaProvvisoria.Genera(data, serie, contoRisconto, contoRateo, contratti, PrimaNotaProvvisoria.EnTipoPrimaNota.Chiusura)
    End Sub

    ''' <summary>
    ''' Opening entry: the same amounts as the closing entry, with Dare and Avere reversed.
    ''' </summary>
    Public Shared Sub GeneraPrimaNotaProvvisoriaApertura(data As Date, serie As Integer, contoRisconto As String, contoRateo As String, contratti As IList(Of BO.DtoProspettoLeasing))
        PrimaNotaProvvisoria.Genera(data, serie, contoRisconto, contoRateo, contratti, PrimaNotaProvvisoria.EnTipoPrimaNota.Apertura)
    End Sub

    ''' <summary>
    ''' Writes one journal voucher for a whole set of plan rows. Each row adds a pair of lines that
    ''' balance each other.
    ''' </summary>
    Private Class PrimaNotaProvvisoria

        Public Enum EnTipoPrimaNota
            Chiusura
            Apertura
        End Enum

        ''' <summary>
        ''' Every row in contratti adds two lines to the same journal entry, which is added to the
        ''' voucher once after the loop, and then the voucher is posted. Each row's contract is
        ''' reloaded to get its leasing account.
        ''' </summary>
        Public Shared Sub Genera(data As Date, serie As Integer, contoRisconto As String, contoRateo As String, contratti As IList(Of BO.DtoProspettoLeasing), tipo As EnTipoPrimaNota)

            Dim IsFirst As Boolean = True
            Dim Im As Double
            Dim Dare As Double
            Dim Avere As Double
            Dim jv As SAPbobsCOM.JournalVouchers

            Dim oContratto As BO.ContrattoLeasing


            jv = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalVouchers)
            jv.JournalEntries.ReferenceDate = data
            jv.JournalEntries.DueDate = data
            jv.JournalEntries.TaxDate = data
            jv.JournalEntries.VatDate = data
            ' All lines share these dates and this series, because the rows form a single entry.
            jv.JournalEntries.Series = serie

            For Each rptLeasing As BO.DtoProspettoLeasing In contratti

                oContratto = GetByKey(rptLeasing.NumeroContratto)

                ' Converto e arrotondo l'importo
                ' ==============================================
                Im = Math.Round(CType(rptLeasing.RiscontoAnno, Double), Context.B1Params.DecimaliImporti)


                ' Dare
                ' =========================================================================
                If tipo = EnTipoPrimaNota.Chiusura Then
                    ' Example: Chiusura with Im = 120 gives Dare 120 and Avere 0. Apertura gives
                    ' the reverse.
                    Dare = Im
                    Avere = 0
                Else
                    Dare = 0
                    Avere = Im
                End If

                ' scambio se minore di 0
                If Im < 0 Then
                    ' A negative amount swaps the two sides and drops the sign. Example: Chiusura
                    ' with Im = -120 gives Dare 0 and Avere 120.
                    Swap(Dare, Avere)
                    Dare = Math.Abs(Dare)
                    Avere = Math.Abs(Avere)
                End If

                ' The entry already holds one empty line, so the first contract fills it. Every
                ' later contract calls Lines.Add first.
                If Not IsFirst Then
                    jv.JournalEntries.Lines.Add()
                End If
                IsFirst = False


                ' Dare goes to Credit and Avere to Debit on the leasing account line. The counter
                ' line below takes the same values crossed over, so the pair always balances.
                jv.JournalEntries.Lines.AccountCode = oContratto.ContoLeasing
                jv.JournalEntries.Lines.Credit = Dare
                jv.JournalEntries.Lines.Debit = Avere
                jv.JournalEntries.Lines.LineMemo = rptLeasing.NumeroContratto


                ' The counter line is added unconditionally, so each contract takes two lines.
                jv.JournalEntries.Lines.Add()
                ' A positive amount goes to the deferral account. Zero or negative amounts go to
                ' the accrual account.
                If Im > 0 Then
                    jv.JournalEntries.Lines.AccountCode = contoRisconto
                Else
                    jv.JournalEntries.Lines.AccountCode = contoRateo
                End If
                jv.JournalEntries.Lines.Credit = Avere
                jv.JournalEntries.Lines.Debit = Dare

            Next
            ' Adds the filled entry to the voucher. A non-zero return raises the company's last
            ' error code and description.
            If jv.JournalEntries.Add() <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)


            ' Posts the voucher. A non-zero return raises an error in the same way.
            If jv.Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)

        End Sub

        ''' <summary>
        ''' Exchanges the two values in place through ByRef.
        ''' </summary>
        Private Shared Sub Swap(ByRef v1 As Double, ByRef v2 As Double)
            Dim dblappo As Double

            dblappo = v1
            v1 = v2
            v2 = dblappo
        End Sub
    End Class

#End Region

#Region "Reports"

#Region "rptProspettoLeasingArt2427 - Prospetto ART2427 diviso per anno/contratto"

    ''' <summary>
    ''' Builds the 2427 report. There is one DTO per contract per year, up to the requested year,
    ''' and each is computed from that contract's amortization plan.
    ''' </summary>
    Public Class ProspettoArticolo2427
        ''' <summary>
        ''' The company name, address and tax ID shown in the report come from the company's
        ''' AdminInfo.
        ''' </summary>
        Public Shared Function GetReport(numeroContratto As String, dataAl As Date, includiContrattiConclusi As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim ai As SAPbobsCOM.AdminInfo
            ai = Company.GetCompanyService.GetAdminInfo()

            Dim report As CrystalDecisions.CrystalReports.Engine.ReportDocument = New rptProspettoLeasingArt2427
            report.SetDataSource(BuildDtoRptLeasing2427(numeroContratto, dataAl, includiContrattiConclusi))

            report.SetParameterValue("CompanyName", ai.CompanyName)
            report.SetParameterValue("CompanyAddress", ai.Address)
            report.SetParameterValue("PartitaIVA", ai.FederalTaxID)

            Return report
        End Function

        ''' <summary>
        ''' Contracts that start after the requested year are dropped. Each remaining contract
        ''' contributes one DTO for each year from its start year up to the earlier of the requested
        ''' year and its end year.
        ''' </summary>
        Private Shared Function BuildDtoRptLeasing2427(numeroContratto As String, dataAl As Date, includiContrattiConclusi As Boolean) As IList(Of BO.DtoRptLeasing2427)
            Dim list As New List(Of BO.DtoRptLeasing2427)
            Dim dto As BO.DtoRptLeasing2427
            Dim contratti As IEnumerable(Of BO.ContrattoLeasing)
            Dim pianoAmmortamento As IList(Of BO.DtoProspettoLeasing)

            Dim q As New BO.ContrattoLeasingQuery With {.NumeroContratto = numeroContratto}
            If Not includiContrattiConclusi Then
                q.Concluso = False
            End If
            contratti = EseguiQuery(q)

            contratti = contratti.Where(Function(c) c.DataInizio.Year <= dataAl.Year)

            For Each contratto As BO.ContrattoLeasing In contratti

                ' The plan is rebuilt for every contract with an empty BP filter and concluded
                ' contracts included, so each year's figures come from the full plan.
                pianoAmmortamento = GetPianoAmmortamento("", contratto.NumeroContratto, True)

                ' Example: start 2023, end 2027, requested year 2025 gives DTOs for 2023, 2024 and
                ' 2025.
                For i As Integer = contratto.DataInizio.Year To Math.Min(dataAl.Year, contratto.DataFineContratto.Year)
                    dto = GetDtoProspettoPerContratto(contratto, New Date(i, 12, 31), pianoAmmortamento)
                    list.Add(dto)
                Next

            Next
            Return list
        End Function

        ''' <summary>
        ''' Fills a contract's summary fields and the lettered values for one year. Values B, D and
        ''' E depend on the year; C and F do not.
        ''' </summary>
        Private Shared Function GetDtoProspettoPerContratto(contratto As BO.ContrattoLeasing, dataAl As Date, pianoAmmortamento As IList(Of BO.DtoProspettoLeasing)) As BO.DtoRptLeasing2427
            Dim annoDataAl As Integer = dataAl.Year

            Dim dto As New BO.DtoRptLeasing2427()
            dto.NumeroContratto = contratto.NumeroContratto
            dto.Anno = annoDataAl
            dto.DescrizioneBene = contratto.Descrizione
            ' riepilogo
            dto.DataContratto = contratto.DataContratto
            dto.DataInizio = contratto.DataInizio
            dto.DataFine = contratto.DataFineContratto
            dto.NumeroRatePeriodiche = contratto.NumeroRatePeriodiche
            dto.Periodicita = contratto.Periodicita.ToString
            dto.ValoreBene = contratto.ValoreBene
            dto.ImportoCanoneAnticipato = contratto.ImportoCanoneAnticipatoConIvaIndetraibile
            dto.ValoreFinanziato = contratto.ValoreRateizzato
            dto.ValoreRiscatto = contratto.ValoreRiscatto
            ' dettaglio quadro generale
            dto.ValoreA = GetValoreA(contratto, pianoAmmortamento, annoDataAl)
            ' Takes that year's plan interest, or 0 when the plan has no row for the year.
            dto.ValoreB = GetValoreOneriFinanziari(pianoAmmortamento, annoDataAl)
            dto.ValoreC = contratto.ValoreBene
            ' Values D and E come from the contract's own amortization methods, for the single
            ' year and for the years up to it.
            dto.ValoreD = contratto.CalcolaImportoAmmortamento(annoDataAl)
            dto.ValoreE = contratto.CalcolaImportoAmmortamentoFinoAdAnno(annoDataAl)
            dto.ValoreF = 0
            ' F is always 0, so the total reduces to C - E.
            dto.ValoreComplessivo = dto.ValoreC - dto.ValoreE + dto.ValoreF

            Return dto
        End Function

        ''' <summary>
        ''' Gives the residual financed amount at the end of a year. Example: 50000 - 10000 advance
        ''' - 24000 installments up to the year + 1500 interest = 17500. The OIC report also calls
        ''' it for the previous year.
        ''' </summary>
        Friend Shared Function GetValoreA(contratto As BO.ContrattoLeasing, pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer) As Decimal
            Dim totCanoni As Decimal = (From d In pianoAmmortamento Where d.Anno <= anno Select d.ImportoCanoniAnno).Sum
            Dim totInteresseForf As Decimal = (From d In pianoAmmortamento Where d.Anno <= anno Select d.InteresseForfettario).Sum

            ' Uses ImportoCanoneAnticipato without the non-deductible VAT, while the plan's
            ' amounts use the ConIvaIndetraibile variants.
            Dim valore As Decimal = contratto.ValoreBene - contratto.ImportoCanoneAnticipato - totCanoni + totInteresseForf
            Return valore
        End Function

        ''' <summary>
        ''' Returns the plan's interest for that exact year, or 0 when the plan has no row for it.
        ''' </summary>
        Private Shared Function GetValoreOneriFinanziari(pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer) As Decimal
            Dim dto As BO.DtoProspettoLeasing = pianoAmmortamento.FirstOrDefault(Function(d) d.Anno = anno)
            Dim valore As Decimal = If(dto Is Nothing, 0, dto.InteresseForfettario)
            Return valore
        End Function

        ''' <summary>
        ''' Sums ValoreD over the DTOs of years strictly before the given year.
        ''' </summary>
        Private Shared Function GetValoreAmmortamentiAnniPrecedenti(listaDto As IList(Of BO.DtoRptLeasing2427), anno As Integer) As Decimal
            Dim valore As Decimal = (From d In listaDto
                                     Where d.Anno < anno
                                     Select d.ValoreD).Sum
            Return valore
        End Function
    End Class

#End Region

#Region "rptProspettoLeasingOIC - Prospetto conto economico del leasing"

    ''' <summary>
    ''' Builds the OIC report. There is one DTO per contract per year, computed from the contract's
    ''' amortization plan and its own amortization methods.
    ''' </summary>
    Public Class ProspettoOIC

        ''' <summary>
        ''' Uses the same AdminInfo parameters as the 2427 report.
        ''' </summary>
        Public Shared Function GetReport(numeroContratto As String, dataAl As Date, includiContrattiConclusi As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim ai As SAPbobsCOM.AdminInfo
            ai = Company.GetCompanyService.GetAdminInfo()

            Dim report As CrystalDecisions.CrystalReports.Engine.ReportDocument = New rptProspettoLeasingOIC
            report.SetDataSource(BuildDtoRptLeasingOIC(numeroContratto, dataAl, includiContrattiConclusi))

            report.SetParameterValue("CompanyName", ai.CompanyName)
            report.SetParameterValue("CompanyAddress", ai.Address)
            report.SetParameterValue("PartitaIVA", ai.FederalTaxID)

            Return report
        End Function

        ''' <summary>
        ''' Selects contracts and years the same way as the 2427 builder: the start year must not be
        ''' after the requested year, and years are capped at the contract's end year.
        ''' </summary>
        Private Shared Function BuildDtoRptLeasingOIC(numeroContratto As String, dataAl As Date, includiContrattiConclusi As Boolean) As IList(Of BO.DtoRptLeasingOIC)
            Dim list As New List(Of BO.DtoRptLeasingOIC)
            Dim dto As BO.DtoRptLeasingOIC
            Dim contratti As IEnumerable(Of BO.ContrattoLeasing)
            Dim pianoAmmortamento As IList(Of BO.DtoProspettoLeasing)

            Dim q As New BO.ContrattoLeasingQuery With {.NumeroContratto = numeroContratto}
            If Not includiContrattiConclusi Then
                q.Concluso = False
            End If
            contratti = EseguiQuery(q)

            contratti = contratti.Where(Function(c) c.DataInizio.Year <= dataAl.Year)

            For Each contratto As BO.ContrattoLeasing In contratti

                pianoAmmortamento = GetPianoAmmortamento("", contratto.NumeroContratto, True)

                For i As Integer = contratto.DataInizio.Year To Math.Min(dataAl.Year, contratto.DataFineContratto.Year)
                    dto = GetDtoProspettoPerContratto(contratto, New Date(i, 12, 31), pianoAmmortamento)
                    list.Add(dto)
                Next

            Next
            Return list
        End Function

        ''' <summary>
        ''' The order of calls matters: values M and T read fields that FillValoriA, GetValoreD and
        ''' FillValoriG must have set first.
        ''' </summary>
        Private Shared Function GetDtoProspettoPerContratto(contratto As BO.ContrattoLeasing, dataAl As Date, pianoAmmortamento As IList(Of BO.DtoProspettoLeasing)) As BO.DtoRptLeasingOIC
            Dim annoDataAl As Integer = dataAl.Year

            Dim dto As New BO.DtoRptLeasingOIC()
            dto.NumeroContratto = contratto.NumeroContratto
            dto.Anno = annoDataAl
            dto.DescrizioneBene = contratto.Descrizione

            FillValoriA(dto, contratto, annoDataAl)

            dto.ValoreD = GetValoreD(pianoAmmortamento, annoDataAl)

            FillValoriG(dto, contratto, pianoAmmortamento, annoDataAl)

            ' In the end year, FillValoriA and FillValoriG leave A7 and G4 at their defaults, so M
            ' then depends on D alone.
            dto.ValoreM = dto.ValoreA7 - dto.ValoreD - dto.ValoreG4
            ' N is 0.314 of M, and O is the remainder. Example: M = 1000 gives N = 314 and O =
            ' 686.
            dto.ValoreN = dto.ValoreM * 0.314D
            dto.ValoreO = dto.ValoreM - dto.ValoreN

            ' P and Q are that year's deductible share and interest from the plan, or 0 when the
            ' plan has no row for the year.
            dto.ValoreP = GetValoreP(pianoAmmortamento, annoDataAl)
            dto.ValoreQ = GetValoreQ(pianoAmmortamento, annoDataAl)
            dto.ValoreR = contratto.CalcolaImportoAmmortamento(annoDataAl)
            ' Example: P 5520 - Q 300 - R 4000 = 1220, so U = 383.08 and V = 836.92.
            dto.ValoreT = dto.ValoreP - dto.ValoreQ - dto.ValoreR
            dto.ValoreU = dto.ValoreT * 0.314D
            dto.ValoreV = dto.ValoreT - dto.ValoreU

            Return dto
        End Function

        ''' <summary>
        ''' Fills the A values. The opening-balance fields are set only when the year is not the
        ''' start year, and the closing fields only when it is not the end year. Fields that are
        ''' skipped keep their defaults.
        ''' </summary>
        Private Shared Sub FillValoriA(dto As BO.DtoRptLeasingOIC, contratto As BO.ContrattoLeasing, anno As Integer)

            ' After the start year, A1 is the asset value minus amortization through the previous
            ' year. Example: 50000 - 20000 = 30000. In the start year, A4 holds the asset value
            ' instead.
            If contratto.DataInizio.Year <> anno Then
                dto.ValoreA2 = contratto.ValoreBene
                dto.ValoreA3 = contratto.CalcolaImportoAmmortamentoFinoAdAnno(anno - 1)
                dto.ValoreA1 = dto.ValoreA2 - dto.ValoreA3
            Else
                dto.ValoreA4 = contratto.ValoreBene
            End If

            ' In the end year, A5 takes A3, which stays at its default when the start and end
            ' years coincide.
            If contratto.DataFineContratto.Year = anno Then
                dto.ValoreA5 = dto.ValoreA3
            End If

            If contratto.DataFineContratto.Year <> anno Then

                dto.ValoreA6 = contratto.CalcolaImportoAmmortamento(anno)
                ' Example for a middle year: 30000 + 0 - 0 - 10000 = 20000, with A6 being that
                ' year's amortization.
                dto.ValoreA7 = dto.ValoreA1 + dto.ValoreA4 - dto.ValoreA5 - dto.ValoreA6
                dto.ValoreA8 = contratto.ValoreBene
                dto.ValoreA9 = contratto.CalcolaImportoAmmortamentoFinoAdAnno(anno)

            End If

        End Sub

        ''' <summary>
        ''' Returns the plan's deferred balance for the year, or 0 when the plan has no row for it.
        ''' </summary>
        Private Shared Function GetValoreD(pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer) As Decimal
            Dim dto As BO.DtoProspettoLeasing = pianoAmmortamento.FirstOrDefault(Function(d) d.Anno = anno)
            Dim valore As Decimal = If(dto Is Nothing, 0, dto.RiscontoAnno)
            Return valore
        End Function

        ''' <summary>
        ''' Fills the G values. G1 is the residual financed amount at the end of the previous year;
        ''' in the start year, G2 is the asset value minus the advance fee instead.
        ''' </summary>
        Private Shared Sub FillValoriG(dto As BO.DtoRptLeasingOIC, contratto As BO.ContrattoLeasing, pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer)
            If contratto.DataInizio.Year <> anno Then
                dto.ValoreG1 = ProspettoArticolo2427.GetValoreA(contratto, pianoAmmortamento, anno - 1)
            Else
                dto.ValoreG2 = contratto.ValoreBene - contratto.ImportoCanoneAnticipato
            End If
            ' G3 is that year's deductible share minus interest, or stays at its default when the
            ' plan has no row for the year.
            Dim p As BO.DtoProspettoLeasing = pianoAmmortamento.FirstOrDefault(Function(d) d.Anno = anno)
            If p IsNot Nothing Then
                dto.ValoreG3 = p.DeducibileAnno - p.InteresseForfettario
            End If

            ' G4 is computed only outside the end year. Example: 17500 + 0 - (5520 - 300) = 12280.
            If contratto.DataFineContratto.Year <> anno Then
                dto.ValoreG4 = dto.ValoreG1 + dto.ValoreG2 - dto.ValoreG3
            End If
        End Sub

        ''' <summary>
        ''' Computes the same formula that GetDtoProspettoPerContratto applies inline to ValoreM.
        ''' </summary>
        Private Shared Function GetValoreM(dto As BO.DtoRptLeasingOIC) As Decimal
            Return dto.ValoreA7 - dto.ValoreD - dto.ValoreG4
        End Function

        ''' <summary>
        ''' Returns that year's deductible share from the plan, or 0 when the plan has no row for
        ''' it.
        ''' </summary>
        Private Shared Function GetValoreP(pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer) As Decimal
            Dim p As BO.DtoProspettoLeasing = pianoAmmortamento.FirstOrDefault(Function(d) d.Anno = anno)
            Return If(p IsNot Nothing, p.DeducibileAnno, 0)
        End Function

        ''' <summary>
        ''' Returns that year's interest from the plan, or 0 when the plan has no row for it.
        ''' </summary>
        Private Shared Function GetValoreQ(pianoAmmortamento As IList(Of BO.DtoProspettoLeasing), anno As Integer) As Decimal
            Dim p As BO.DtoProspettoLeasing = pianoAmmortamento.FirstOrDefault(Function(d) d.Anno = anno)
            Return If(p IsNot Nothing, p.InteresseForfettario, 0)
        End Function

    End Class

#End Region


#End Region

End Class
