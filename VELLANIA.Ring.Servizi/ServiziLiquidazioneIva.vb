' Builds, checks, prints and exports a periodic or annual VAT settlement (LiquidazioneIVA).
' GetLiquidazioneIva computes one for a period, and Valida/Crea check and save it. GetReport and
' StampaInPdf print it and record its last page. The nested PrimaNotaGiroconto class turns the VAT
' summary into a journal voucher, and F24Telematico writes a payment file. Consecutive settlements
' are chained: each one takes its carried credit, starting plafond and first page number from the
' one before it, through GetLast, GetLastByAnno and GetLiquidazionePrecedente. So settlements must
' be created in period order, which ValidaProgressivo enforces.
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Stateless service with only Shared members and two nested helper classes. Every piece of shared
''' state is read from Context (configuration, company connection) or through the DAL.
''' </summary>
Public Class ServiziLiquidazioneIva
    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, which leaves its message in
    ''' messaggioValidazione; on success the message is an empty string. Pass crea = True only when
    ''' saving a new settlement, because the extra checks query the registers and the settlements
    ''' already stored.
    ''' </summary>
    Public Shared Function Valida(liqIva As LiquidazioneIVA, crea As Boolean, ByRef messaggioValidazione As String) As Boolean
        messaggioValidazione = ""
        If liqIva.Anno <= 0 Then
            messaggioValidazione = "Selezionare l'anno."
            Return False
        End If
        If String.IsNullOrWhiteSpace(liqIva.Periodo) Then
            messaggioValidazione = "Selezionare il periodo."
            Return False
        End If
        ' Checks the date basis requested for this settlement against the one allowed by the
        ' configuration.
        If Not ValidaTipoData(liqIva.TipoData, messaggioValidazione) Then
            Return False
        End If
        ' A PlafondDataCalcolo equal to zero means no date basis has been chosen.
        ' GetDataCalcoloPlafond can return that value for the first period of a year, so the user
        ' must pick one before saving.
        If liqIva.PlafondDataCalcolo = 0 Then
            messaggioValidazione = "Selezionare la data per il calcolo del plafond."
            Return False
        End If
        If crea Then
            ' The period type (monthly, quarterly, annual) must agree with the type set in the
            ' fiscal-print configuration.
            If Not ServiziStampeFiscali.ValidaTipoPeriodoConTipoPeriodoParametrizzazione(ServiziStampeFiscali.GetPeriodo(liqIva.Periodo), messaggioValidazione) Then
                Return False
            End If
            ' Creation is refused until every VAT register for this year and period has been
            ' printed in final form.
            If Not Servizi.ServiziRegistriIva.TuttiRegistriStampati(liqIva.Anno, liqIva.Periodo, 1) Then
                messaggioValidazione = "Prima di procedere è necessario stampare tutti i registri IVA in definitivo."
                Return False
            End If
            ' Last check: the period must be the next one in sequence and must not already be
            ' stored.
            If Not ValidaProgressivo(liqIva.Periodo, liqIva.Anno, messaggioValidazione) Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' The parameter tipoData is the basis requested by the user; the configuration decides which
    ''' bases are allowed. When the configuration is Registrazione, an AllocazioneIVA request is
    ''' rejected, and the reverse also holds. Any other configured value lets both through.
    ''' </summary>
    Private Shared Function ValidaTipoData(tipoData As EnumTipoDataIVA, ByRef messaggioValidazione As String) As Boolean
        messaggioValidazione = ""
        Select Case Context.RingParams.LiquidazioneIVA.TipoData
            Case Parametri.ParametriLiquidazioneIVA.EnumTipoData.Registrazione
                If tipoData = EnumTipoDataIVA.AllocazioneIVA Then
                    messaggioValidazione = "La parametrizzazione consente di effettuare la liquidazione solo per data di registrazione."
                    Return False
                End If
            Case Parametri.ParametriLiquidazioneIVA.EnumTipoData.AllocazioneIVA
                If tipoData = EnumTipoDataIVA.Registrazione Then
                    messaggioValidazione = "La parametrizzazione consente di effettuare la liquidazione solo per data di allocazione IVA."
                    Return False
                End If
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Enforces the chain of settlements. The first one ever must match the configured start year
    ''' and period. A period can be stored only once. An annual settlement must follow the last
    ''' settlement of its own year, and any other period must follow the last settlement overall.
    ''' </summary>
    Private Shared Function ValidaProgressivo(codicePeriodoInStampa As String, annoInStampa As Integer, ByRef messaggioValidazione As String) As Boolean
        '20150105
        messaggioValidazione = ""
        ' GetLast returns a LiquidazioneIvaSconosciuta instance, not Nothing, when no settlement
        ' is stored; every lookup in this file tests for that type to mean "not found".
        Dim last As LiquidazioneIVA = GetLast()
        ' With nothing stored yet, both the year and the period code must equal the configured
        ' start. For example, with a configured start year Y and period P, only (Y, P) passes; any
        ' other pair gets the same message.
        If TypeOf (last) Is LiquidazioneIvaSconosciuta Then
            If annoInStampa = Context.RingParams.StampeFiscali.AnnoInizio Then
                If codicePeriodoInStampa = Context.RingParams.StampeFiscali.PeriodoInizio Then
                    Return True
                Else
                    messaggioValidazione = "Il periodo d'inizio impostato nella parametrizzazione non coincide col periodo in stampa."
                    Return False
                End If
            Else
                messaggioValidazione = "Il periodo d'inizio impostato nella parametrizzazione non coincide col periodo in stampa."
                Return False
            End If
        End If
        ' A stored settlement for the same year and period means this one has already been
        ' printed.
        If TypeOf (GetByKey(annoInStampa, codicePeriodoInStampa)) IsNot LiquidazioneIvaSconosciuta Then
            messaggioValidazione = "Il periodo selezionato è già stato stampato."
            Return False
        End If
        ' An annual settlement is checked against the last settlement of its own year, not the
        ' last one overall. If none exists for that year, the earlier periods count as not
        ' printed.
        If ServiziStampeFiscali.GetPeriodo(codicePeriodoInStampa).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Dim lastLiqIvaDellAnno As LiquidazioneIVA = GetLastByAnno(annoInStampa)
            If TypeOf (lastLiqIvaDellAnno) Is LiquidazioneIvaSconosciuta Then
                messaggioValidazione = "Non sono stati stampati i periodi precedenti."
                Return False
            End If
            If Not ServiziStampeFiscali.IsPeriodiSequenziali(lastLiqIvaDellAnno.Periodo, lastLiqIvaDellAnno.Anno, codicePeriodoInStampa, annoInStampa) Then
                messaggioValidazione = "Non sono stati stampati i periodi precedenti."
                Return False
            End If
        ElseIf Not ServiziStampeFiscali.IsPeriodiSequenziali(last.Periodo, last.Anno, codicePeriodoInStampa, annoInStampa) Then
            messaggioValidazione = "Non sono stati stampati i periodi precedenti."
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a provisional journal voucher that moves the period's VAT balances from the tax
    ''' accounts onto the configured balancing account.
    ''' </summary>
    Public Class PrimaNotaGiroconto
        ''' <summary>
        ''' Requires a balancing account in the configuration and refuses annual periods. The
        ''' settlement and year arguments are not read here.
        ''' </summary>
        Private Shared Function ValidaGeneraPrimaNotaProvvisoria(liqIva As LiquidazioneIVA, anno As Integer,
                                                                    periodo As PeriodoIva,
                                                                    ByRef messaggioValidazione As String) As Boolean
            If String.IsNullOrWhiteSpace(Context.RingParams.LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA) Then
                messaggioValidazione = "Conto di saldo non definito in parametrizzazione delle stampe fiscali."
                Return False
            End If
            If periodo.TipoPeriodo = EnumModalitaIVA.Annuale Then
                messaggioValidazione = "Funzione non disponibile per la liquidazione annuale."
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Pipeline: validate, load the VAT summary dataset, add mirror rows for split payment,
        ''' aggregate the rows into one net line per account plus balancing lines, then post them.
        ''' Throws ValidationException for a configuration problem and ApplicationException,
        ''' carrying the DI API error code and text, when posting fails.
        ''' </summary>
        Public Shared Sub GeneraPrimaNotaProvvisoria(liqIva As LiquidazioneIVA, anno As Integer,
                                                    periodo As PeriodoIva)
            Dim messaggioValidazione As String = ""
            If Not ValidaGeneraPrimaNotaProvvisoria(liqIva, anno, periodo, messaggioValidazione) Then
                Throw New ValidationException(messaggioValidazione)
            End If
            ' Loads the same summary dataset the printed report uses, so the voucher matches the
            ' printout.
            Dim DsRiepilogio As DsRptLiquidazioneIVA = GetDataSetRiepilogoIva(liqIva, anno, periodo)
            ' Must run before BuildDtoDettagliPrimaNota, because the flagged duplicate rows are
            ' what route split-payment amounts to their own account.
            DuplicaRigheSplitPayment(DsRiepilogio) 'per assoggettabilità ad IVA in caso di giroconto IVA
            Dim DtosDetPrimaNota As IList(Of DtoDettaglioPrimaNota) = BuildDtoDettagliPrimaNota(DsRiepilogio)
            ' The entry goes into a JournalVouchers batch object, not straight into a journal
            ' entry. It is saved only by the two Add calls at the end.
            Dim journalVoucher As SAPbobsCOM.JournalVouchers = Context.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalVouchers)
            Dim jo As SAPbobsCOM.JournalEntries = journalVoucher.JournalEntries
            Dim dtFinePeriodo As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo.CodPeriodo, anno)
            ' Every date of the entry is set to the last day of the settled period.
            jo.ReferenceDate = dtFinePeriodo
            jo.DueDate = dtFinePeriodo
            jo.TaxDate = dtFinePeriodo
            jo.VatDate = dtFinePeriodo
            jo.Memo = String.Format("Giroconto IVA {0} {1}", periodo.DesPeriodo, liqIva.Anno)
            ' Automatic VAT calculation is turned off, so the entry holds only the lines built
            ' below.
            jo.AutoVAT = SAPbobsCOM.BoYesNoEnum.tNO
            ' In the DI API the Lines collection already has one current line. The first account
            ' therefore fills that line, and each later one calls Lines.Add first to append and
            ' move to a new line.
            Dim isFirstLine As Boolean = True
            For Each DtoDetPrimaNota As DtoDettaglioPrimaNota In DtosDetPrimaNota
                If Not isFirstLine Then
                    jo.Lines.Add()
                End If
                isFirstLine = False
                jo.Lines.AccountCode = DtoDetPrimaNota.CodiceConto
                jo.Lines.Debit = DtoDetPrimaNota.Dare
                jo.Lines.Credit = DtoDetPrimaNota.Avere
            Next
            ' JournalEntries.Add puts the entry into the voucher batch, and journalVoucher.Add
            ' then saves the batch. Either call returning non-zero throws with the company's last
            ' error.
            If journalVoucher.JournalEntries.Add() <> 0 Then
                Throw New ApplicationException(Context.Company.GetLastErrorCode & " " & Context.Company.GetLastErrorDescription)
            End If
            If journalVoucher.Add <> 0 Then
                Throw New ApplicationException(Context.Company.GetLastErrorCode & " " & Context.Company.GetLastErrorDescription)
            End If
        End Sub
        ''' <summary>
        ''' Adds one copy of each summary row whose VAT code is flagged SplitPayment. The copy has
        ''' TotIVA negated and GirocontoIVA_SplitPay set. For Acquisti rows the copy posts the
        ''' opposite sign of the original, and GetCodiceConto sends flagged rows to
        ''' SplitPaymentAccount when that account is set. The net effect moves the amount from
        ''' TaxAccount to that account.
        ''' </summary>
        Private Shared Sub DuplicaRigheSplitPayment(DsRiepilogo As DsRptLiquidazioneIVA)
            ' Matching rows are gathered first and added in a second loop, because adding rows to
            ' a DataTable while enumerating its Rows collection makes the enumerator throw.
            Dim lstRR As New List(Of DsRptLiquidazioneIVA.RiepilogoIvaRow)
            For Each RiepilogoIvaRow As DsRptLiquidazioneIVA.RiepilogoIvaRow In DsRiepilogo.RiepilogoIva
                If Common.Servizi.ServiziIva.GetByKey(RiepilogoIvaRow.Code).SplitPayment Then lstRR.Add(RiepilogoIvaRow)
            Next
            For Each RR As DsRptLiquidazioneIVA.RiepilogoIvaRow In lstRR
                Dim RiepilogoIvaRow As DsRptLiquidazioneIVA.RiepilogoIvaRow = DsRiepilogo.RiepilogoIva.NewRiepilogoIvaRow
                ' Copying ItemArray clones every column value of the source row into the new row
                ' before the two fields below are changed.
                RiepilogoIvaRow.ItemArray = RR.ItemArray
                RiepilogoIvaRow.TotIVA = -RiepilogoIvaRow.TotIVA
                RiepilogoIvaRow.GirocontoIVA_SplitPay = True
                DsRiepilogo.RiepilogoIva.AddRiepilogoIvaRow(RiepilogoIvaRow)
            Next
        End Sub

        ''' <summary>
        ''' Turns the summary rows into balanced voucher lines. Signed amounts are summed per
        ''' account, each account is netted to one side, accounts that net to zero are dropped, and
        ''' balancing-account lines are added so the entry balances. An unknown VAT code or a row
        ''' category other than Acquisti/Vendite throws ApplicationException.
        ''' </summary>
        Private Shared Function BuildDtoDettagliPrimaNota(DsRiepilogo As DsRptLiquidazioneIVA) As IList(Of DtoDettaglioPrimaNota)
            Dim lstDtos As New List(Of DtoDettaglioPrimaNota)
            Dim vg As SAPbobsCOM.VatGroups = Context.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)
            For Each RiepilogoIvaRow As DsRptLiquidazioneIVA.RiepilogoIvaRow In DsRiepilogo.RiepilogoIva
                ' The VAT code must exist; a VatGroupsSconosciuta result means it was not found.
                Dim iva As Common.BO.VatGroups = Common.Servizi.ServiziIva.GetByKey(RiepilogoIvaRow.Code)
                If TypeOf iva Is Common.BO.VatGroupsSconosciuta Then
                    Throw New ApplicationException(String.Format("Codice IVA {0} non trovato.", RiepilogoIvaRow.Code))
                End If
                Dim reverseCharge As Boolean = False
                Dim codConto As String = GetCodiceConto(RiepilogoIvaRow, iva, reverseCharge)
                ' Lines are keyed by account code, so several VAT codes that share one tax account
                ' add into the same line.
                Dim DtoDetPrimaNota As DtoDettaglioPrimaNota = lstDtos.FirstOrDefault(Function(d) d.CodiceConto = codConto)
                If DtoDetPrimaNota Is Nothing Then
                    DtoDetPrimaNota = New DtoDettaglioPrimaNota With {.CodiceConto = codConto}
                    lstDtos.Add(DtoDetPrimaNota)
                End If
                Dim valore As Decimal
                ' Purchases use TotIVA and sales use ImpostaDetraibile. A positive value adds to
                ' Dare and a negative one adds its absolute value to Avere.
                Select Case RiepilogoIvaRow.Category
                    Case EnumCategoriaDocumento.Acquisti
                        valore = RiepilogoIvaRow.TotIVA
                    Case EnumCategoriaDocumento.Vendite
                        valore = RiepilogoIvaRow.ImpostaDetraibile
                    Case Else
                        Throw New ApplicationException(String.Format("Category {0} non supportata.", RiepilogoIvaRow.Category))
                End Select
                If valore >= 0 Then
                    DtoDetPrimaNota.Dare += valore
                Else
                    DtoDetPrimaNota.Avere += Math.Abs(valore)
                End If
            Next
            ' Nets each account to a single side. For example, Dare 100 and Avere 30 become Dare
            ' 70, Avere 0; Dare 20 and Avere 50 become Dare 0, Avere 30; equal sides become 0 and
            ' 0.
            For Each dtoDetPrimaNot As DtoDettaglioPrimaNota In lstDtos
                dtoDetPrimaNot.Dare = dtoDetPrimaNot.Dare - dtoDetPrimaNot.Avere
                If dtoDetPrimaNot.Dare > 0 Then
                    dtoDetPrimaNot.Avere = 0
                Else
                    dtoDetPrimaNot.Avere = Math.Abs(dtoDetPrimaNot.Dare)
                    dtoDetPrimaNot.Dare = 0
                End If
            Next
            ' Removes accounts whose net is zero so no empty line is posted.
            lstDtos = lstDtos.FindAll(Function(d) d.Dare <> 0 OrElse d.Avere <> 0).ToList

            'gestione conto di saldo provvisorio
            Dim codSaldo As String = Context.RingParams.LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA
            ' When splitting is on, each account line is followed at once by its own balancing
            ' line on the opposite side. Otherwise a single balancing line absorbs the total
            ' difference.
            If Context.RingParams.LiquidazioneIVA.SuddividiContoSaldoPrimaNotaGirocontoIVA Then
                ' The loop walks backwards so inserting at i + 1 does not shift the lines still to
                ' be visited. For example, [A Dare 70, B Avere 30] becomes [A Dare 70, saldo Avere
                ' 70, B Avere 30, saldo Dare 30].
                For i As Integer = lstDtos.Count - 1 To 0 Step -1
                    Dim DtoDetPrimaNot As DtoDettaglioPrimaNota = lstDtos.Item(i)
                    Dim DtoDettPNot As New DtoDettaglioPrimaNota
                    DtoDettPNot.CodiceConto = codSaldo
                    If DtoDetPrimaNot.Dare <> 0 Then DtoDettPNot.Avere = DtoDetPrimaNot.Dare
                    If DtoDetPrimaNot.Avere <> 0 Then DtoDettPNot.Dare = DtoDetPrimaNot.Avere
                    lstDtos.Insert(i + 1, DtoDettPNot)
                Next
            Else
                ' Example: total Dare 500 and total Avere 800 give saldoTot = -300, so the
                ' balancing line gets Dare 300 and the entry balances at 800 on each side. A zero
                ' difference adds no line.
                Dim dareTot As Decimal = lstDtos.Sum(Function(r) r.Dare)
                Dim avereTot As Decimal = lstDtos.Sum(Function(r) r.Avere)
                Dim saldoTot As Decimal = dareTot - avereTot
                If saldoTot <> 0 Then
                    Dim DtoDettPNot As New DtoDettaglioPrimaNota
                    DtoDettPNot.CodiceConto = codSaldo
                    If saldoTot < 0 Then
                        DtoDettPNot.Dare = Math.Abs(saldoTot)
                    Else
                        DtoDettPNot.Avere = saldoTot
                    End If
                    lstDtos.Add(DtoDettPNot)
                End If
            End If
            Return lstDtos
        End Function

        ''' <summary>
        ''' Chooses the account a summary row posts to. Sales always use TaxAccount. Purchases start
        ''' from TaxAccount. SplitPaymentAccount replaces it for a VAT code with Category 0 and
        ''' SplitPayment set when the row is a flagged duplicate and the account is set.
        ''' AcquisitionTaxAccount replaces it for input-tax codes with AcquisitionReverse set when
        ''' that account is set. If both conditions hold, the second one wins.
        ''' </summary>
        Private Shared Function GetCodiceConto(RiepilogoIvaRow As DsRptLiquidazioneIVA.RiepilogoIvaRow, iva As Common.BO.VatGroups,
                                                ByRef IvaIsReverseCharge As Boolean) As String
            IvaIsReverseCharge = False
            'in caso di split payment = true e giroconto iva split payment è valorizzato IVA_VenditeSplitPayment
            Select Case RiepilogoIvaRow.Category
                Case EnumCategoriaDocumento.Acquisti
                    Dim stgc As String = iva.TaxAccount
                    If iva.Category = 0 AndAlso iva.SplitPayment AndAlso
                        RiepilogoIvaRow.GirocontoIVA_SplitPay AndAlso
                        Not String.IsNullOrWhiteSpace(iva.SplitPaymentAccount) Then
                        stgc = iva.SplitPaymentAccount
                    End If
                    If iva.Category = SAPbobsCOM.BoVatCategoryEnum.bovcInputTax AndAlso
                        iva.AcquisitionReverse AndAlso
                        Not String.IsNullOrWhiteSpace(iva.AcquisitionTaxAccount) Then
                        stgc = iva.AcquisitionTaxAccount
                    End If
                    Return stgc
                Case EnumCategoriaDocumento.Vendite
                    Return iva.TaxAccount
                Case Else
                    Throw New ApplicationException(String.Format("Categoria IVA {0} non supportata.", iva.Category.ToString))
            End Select
        End Function

        ''' <summary>
        ''' One voucher line being built: account code with Dare (debit) and Avere (credit) amounts.
        ''' After netting, at most one of the two is non-zero.
        ''' </summary>
        Private Class DtoDettaglioPrimaNota
            Public Property CodiceConto As String
            Public Property Dare As Decimal
            Public Property Avere As Decimal
        End Class
    End Class

    ''' <summary>
    ''' Validates with creation checks on and throws ValidationException with the first failing
    ''' message; only when every check passes is the record saved through the DAL.
    ''' </summary>
    Public Shared Sub Crea(ByVal liqIva As LiquidazioneIVA)
        Dim msg As String = ""
        If Not Valida(liqIva, True, msg) Then
            Throw New ValidationException(msg)
        End If
        DAL.LiquidazioneIvaDM.Crea(liqIva)
    End Sub

    ''' <summary>
    ''' Assigns the record identifier through the DAL. AggiornaPaginaFinale later looks the record
    ''' up by that Id.
    ''' </summary>
    Public Shared Sub AssegnaId(ByVal liqIva As LiquidazioneIVA)
        DAL.LiquidazioneIvaDM.AssegnaId(liqIva)
    End Sub

    ''' <summary>
    ''' Proposes the plafond date basis for a new settlement. The first settlement of a year takes
    ''' it from the year's first period when computing an annual settlement, and otherwise returns
    ''' the enum's default. Later periods inherit it from the previous settlement.
    ''' </summary>
    Public Shared Function GetDataCalcoloPlafond(periodo As String, anno As Integer) As LiquidazioneIVA.EnumDataCalcoloPlafond
        If IsPrimaLiquidazioneDellAnnoOAnnuale(periodo, anno) Then
            Dim dataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond = Nothing
            Dim credito As Decimal
            Dim plafondIniziale As Decimal
            GetCreditoAnnoPrecedenteEDatiPlafond(anno, periodo, credito, plafondIniziale, dataCalcoloPlafond)
            Return dataCalcoloPlafond
        Else
            ' Only the period directly before this one is looked up; if none is found, the value
            ' comes from the LiquidazioneIvaSconosciuta instance.
            Return GetLiquidazionePrecedente(periodo, anno, 1).PlafondDataCalcolo
        End If
    End Function

    ''' <summary>
    ''' Builds a new, unsaved settlement for the given period. Year, period, plafond basis, date
    ''' basis and the configured quarterly interest rate are set first, because
    ''' FillCreditiPrecedentiPlafondIniziale reads Periodo and Anno from the object. Annual periods
    ''' then sum the year's stored settlements. Other periods compute their totals from the postings
    ''' between the period's first and last day.
    ''' </summary>
    Public Shared Function GetLiquidazioneIva(periodo As String, anno As Integer,
                                                dataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond, tipoData As EnumTipoDataIVA) As LiquidazioneIVA
        Dim liqIva As New LiquidazioneIVA
        Dim dataInizio As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno)
        Dim dataFine As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo, anno)
        liqIva.Anno = anno
        liqIva.Periodo = periodo
        liqIva.PlafondDataCalcolo = dataCalcoloPlafond
        liqIva.TipoData = tipoData
        liqIva.PercInteresseTrimestrale = Context.RingParams.LiquidazioneIVA.PercentualeInteressiTrimestrale
        ' Carries over the credit and starting plafond, from the previous year for a first period
        ' of the year, otherwise from the previous settlement.
        FillCreditiPrecedentiPlafondIniziale(liqIva, anno)
        ' An annual settlement adds up the stored periodic settlements instead of querying
        ' postings.
        If ServiziStampeFiscali.GetPeriodo(periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            FillLiquidazioneAnnualeEDatiPlafond(liqIva, anno)
        Else
            ' The active registers are passed to the DAL query and used again in FillLiquidazione
            ' to classify reverse-charge series.
            Dim registriAttivi As IList(Of RegistroIvaDefinizione) = GetRegistriAttivi(periodo, anno)
            Dim dto As IList(Of DtoLiquidazioneIva) = DAL.LiquidazioneIvaDM.GetCalcoloLiquidazione(
                    dataInizio, dataFine,
                    Context.RingParams.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva,
                    registriAttivi, tipoData) 'variato 20150105
            ' The plafond figures and warnings use the same dataInizio/dataFine window as the VAT
            ' totals.
            FillLiquidazione(liqIva, dto, registriAttivi)
            FillPlafond(liqIva, dataInizio, dataFine)
            SetAvvisiPlafond(liqIva, dataInizio, dataFine)
        End If
        '20150105
        liqIva.PaginaIniziale = GetPaginaIniziale(dataInizio, periodo)
        Return liqIva
    End Function
    ''' <summary>
    ''' Annual periods use every non-obsolete register; other periods use only the registers
    ''' printable for that year and period.
    ''' </summary>
    Private Shared Function GetRegistriAttivi(periodo As String, anno As Integer) As IList(Of RegistroIvaDefinizione)
        Dim PeriodoIva As PeriodoIva = ServiziStampeFiscali.GetPeriodo(periodo)
        If PeriodoIva.TipoPeriodo = EnumModalitaIVA.Annuale Then Return ServiziRegistroIvaDefinizione.GetAllNonObsoleti()
        Return ServiziRegistroIvaDefinizione.GetStampabiliPerPeriodo(anno, PeriodoIva)
    End Function
    'MODIFICATO
    Private Shared Sub FillLiquidazione(ByVal liqIva As LiquidazioneIVA,
                                        ByVal dto As IList(Of DtoLiquidazioneIva),
                                        registriAttivi As IList(Of RegistroIvaDefinizione))
        ' Sorts each calculated row into the settlement's debit/credit buckets by category,
        ' deferred flag, reverse charge, receipts (Corisptivi) and split payment. It then nets the
        ' sales, receipts and purchase pairs with no swap and flips the sign of the split-payment
        ' credit. The reverse-charge, Art74 and split-payment buckets are left unnetted.
        Dim debito As Decimal
        Dim credito As Decimal
        ' Debito and credito are reassigned on every row, so nothing leaks between rows.
        For Each db As DtoLiquidazioneIva In dto
            debito = db.Debit
            ' Reverse-charge rows take their credit from CreditoDeducibile instead of Credit.
            If db.AcqstnRvrs Then
                credito = db.CreditoDeducibile
            Else
                credito = db.Credit
            End If
            ' Rows with both sides zero are skipped. Categories other than Acquisti and Vendite
            ' fall through the Select and are ignored.
            If credito <> 0 Or debito <> 0 Then
                Select Case db.Category
                    Case DtoLiquidazioneIva.EnumCategoriaIva.Acquisti
                        ' Rows whose SourceLine is -7 go to the deferred purchase buckets before
                        ' any reverse-charge test.
                        If db.SourceLine = -7 Then
                            liqIva.IvaAcquistiDifferitaDebito += debito
                            liqIva.IvaAcquistiDifferitaCredito += credito
                        ElseIf db.AcqstnRvrs Then
                            ' Finds the active registers that list the row's series. The first
                            ' match decides the reverse-charge class.
                            Dim registri As IEnumerable(Of RegistroIvaDefinizione) =
                                From DefReg As RegistroIvaDefinizione In registriAttivi
                                From Series As RegistroIvaSerie In DefReg.Series
                                Where Series.Serie = db.Series
                                Select DefReg
                            If registri.Any Then
                                Dim registro As RegistroIvaDefinizione = registri.ElementAtOrDefault(0)
                                ' Maps the register's reverse-charge category to a pair of
                                ' buckets: UE, Extra_UE, MentoSettima (Art74) or ReverseCharge.
                                Select Case registro.CategoriaReverseChargeLiquidazioneIva
                                    Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.UE
                                        liqIva.IvaAutofattureCeeDebito += debito
                                        liqIva.IvaAutofattureCeeCredito += credito
                                    Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Extra_UE
                                        liqIva.IvaAutofattureDebito += debito
                                        liqIva.IvaAutofattureCredito += credito
                                    Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.MentoSettima
                                        liqIva.IvaArt74Debito += debito
                                        liqIva.IvaArt74Credito += credito
                                    Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.ReverseCharge
                                        liqIva.IvaReverseChargeDebito += debito
                                        liqIva.IvaReverseChargeCredito += credito
                                    ' A register with no reverse-charge category is treated as UE,
                                    ' and a warning naming the series and register is appended to
                                    ' Avvisi.
                                    Case Else
                                        liqIva.IvaAutofattureCeeDebito += debito
                                        liqIva.IvaAutofattureCeeCredito += credito
                                        liqIva.Avvisi &= String.Format("La serie {0} contiene registrazioni reverse charge ma è definita nel registro '{1}' in cui la categoria reverse charge non è stata specificata. ", db.Series, registro.Descrizione) &
                                                            "L'importo verrà classificato come transazioni UE." & vbCrLf
                                End Select
                            Else
                                ' A reverse-charge series found in no active register is also
                                ' counted as UE, with its own warning.
                                liqIva.IvaAutofattureCeeDebito += debito
                                liqIva.IvaAutofattureCeeCredito += credito
                                liqIva.Avvisi &= String.Format("La serie {0} contiene registrazioni reverse charge ma non è definita in nessun registro IVA. ", db.Series) &
                                    "L'importo verrà classificato come transazioni UE." & vbCrLf
                            End If
                        Else
                            liqIva.IvaAcquistiDebito += debito
                            liqIva.IvaAcquistiCredito += credito
                        End If
                    Case DtoLiquidazioneIva.EnumCategoriaIva.Vendite
                        If db.SourceLine = -7 Then
                            liqIva.IvaVenditeDifferitaDebito += debito
                            liqIva.IvaVenditeDifferitaCredito += credito
                        ElseIf db.Corisptivi Then
                            liqIva.IvaCorrispettiviDebito += debito
                            liqIva.IvaCorrispettiviCredito += credito
                        Else
                            liqIva.IvaVenditeDebito += debito
                            ' For ordinary sales the debit always goes to IvaVenditeDebito. The
                            ' credit goes to ScissionePagamentiCredito when the row is split
                            ' payment.
                            If db.SplitPayment Then
                                liqIva.ScissionePagamentiCredito += credito
                            Else
                                liqIva.IvaVenditeCredito += credito
                            End If
                        End If
                End Select
            End If
        Next db
        ' Must run after the loop so each pair is netted on its final totals.
        FillDebitoCredito(liqIva, False)
        ' The split-payment credit is stored with its sign reversed after aggregation.
        liqIva.ScissionePagamentiCredito = -liqIva.ScissionePagamentiCredito

    End Sub
    ''' <summary>
    ''' Nets the five pairs for deferred sales, receipts, sales, deferred purchases and purchases
    ''' through SetDebitoCredito; swap is passed to every call.
    ''' </summary>
    Private Shared Sub FillDebitoCredito(liqIva As LiquidazioneIVA, swap As Boolean)
        SetDebitoCredito(liqIva.IvaVenditeDifferitaDebito,
                         liqIva.IvaVenditeDifferitaCredito, swap)
        SetDebitoCredito(liqIva.IvaCorrispettiviDebito,
                         liqIva.IvaCorrispettiviCredito, swap)
        SetDebitoCredito(liqIva.IvaVenditeDebito,
                         liqIva.IvaVenditeCredito, swap)
        SetDebitoCredito(liqIva.IvaAcquistiDifferitaDebito,
                          liqIva.IvaAcquistiDifferitaCredito, swap)
        SetDebitoCredito(liqIva.IvaAcquistiDebito,
                         liqIva.IvaAcquistiCredito, swap)
    End Sub

    ''' <summary>
    ''' Annual settlement: loads every stored settlement of the year, keeps only the non-annual ones
    ''' and sums each amount field into liqIva. VAT pairs, error pairs and change pairs are then
    ''' netted with swap. Non-payment, advance, refund and plafond amounts are only summed. With no
    ''' periodic settlements stored, every sum is zero.
    ''' </summary>
    Private Shared Sub FillLiquidazioneAnnualeEDatiPlafond(liqIva As LiquidazioneIVA, anno As Integer)
        Dim liqsIva As IList(Of LiquidazioneIVA) = DAL.LiquidazioneIvaDM.GetByAnno(anno)
        ' Annual records are excluded so an earlier annual settlement for the same year is not
        ' counted again.
        Dim liquidazioneIvaTotale As List(Of LiquidazioneIVA) =
            (From l In liqsIva
             Where Not (ServiziStampeFiscali.GetPeriodo(l.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale)
             Select l).ToList()
        liqIva.IvaVenditeDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaVenditeDebito)
        liqIva.IvaVenditeCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaVenditeCredito)
        liqIva.ScissionePagamentiCredito = liquidazioneIvaTotale.Sum(Function(l) l.ScissionePagamentiCredito)
        liqIva.IvaVenditeDifferitaDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaVenditeDifferitaDebito)
        liqIva.IvaVenditeDifferitaCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaVenditeDifferitaCredito)
        liqIva.IvaCorrispettiviDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaCorrispettiviDebito)
        liqIva.IvaCorrispettiviCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaCorrispettiviCredito)
        liqIva.IvaAcquistiDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAcquistiDebito)
        liqIva.IvaAcquistiCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAcquistiCredito)
        liqIva.IvaAcquistiDifferitaDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAcquistiDifferitaDebito)
        liqIva.IvaAcquistiDifferitaCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAcquistiDifferitaCredito)
        liqIva.IvaAutofattureCeeDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAutofattureCeeDebito)
        liqIva.IvaAutofattureCeeCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAutofattureCeeCredito)
        liqIva.IvaAutofattureDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAutofattureDebito)
        liqIva.IvaAutofattureCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaAutofattureCredito)
        liqIva.IvaArt74Debito = liquidazioneIvaTotale.Sum(Function(l) l.IvaArt74Debito)
        liqIva.IvaArt74Credito = liquidazioneIvaTotale.Sum(Function(l) l.IvaArt74Credito)
        liqIva.IvaReverseChargeDebito = liquidazioneIvaTotale.Sum(Function(l) l.IvaReverseChargeDebito)
        liqIva.IvaReverseChargeCredito = liquidazioneIvaTotale.Sum(Function(l) l.IvaReverseChargeCredito)
        ' With swap the net stays on the larger side. For example, summed debit 100 and credit 40
        ' become 0 and 60 inside SetDebitoCredito, and the swap turns them into debit 60, credit
        ' 0.
        FillDebitoCredito(liqIva, True)
        liqIva.ErroreMesePrecedenteDebito = liquidazioneIvaTotale.Sum(Function(l) l.ErroreMesePrecedenteDebito)
        liqIva.ErroreMesePrecedenteCredito = liquidazioneIvaTotale.Sum(Function(l) l.ErroreMesePrecedenteCredito)
        ' Carried-over errors and changes are netted the same way as the VAT pairs above.
        SetDebitoCredito(liqIva.ErroreMesePrecedenteDebito, liqIva.ErroreMesePrecedenteCredito, True)
        ' These totals are summed without netting.
        liqIva.NonPagatoMesePrecedenteDebito = liquidazioneIvaTotale.Sum(Function(l) l.NonPagatoMesePrecedenteDebito)
        liqIva.AccontoVersatoCredito = liquidazioneIvaTotale.Sum(Function(l) l.AccontoVersatoCredito)
        liqIva.RimborsoCompensazioneDebito = liquidazioneIvaTotale.Sum(Function(l) l.RimborsoCompensazioneDebito)
        liqIva.VariazioniDebito = liquidazioneIvaTotale.Sum(Function(l) l.VariazioniDebito)
        liqIva.VariazioniCredito = liquidazioneIvaTotale.Sum(Function(l) l.VariazioniCredito)
        SetDebitoCredito(liqIva.VariazioniDebito, liqIva.VariazioniCredito, True)
        liqIva.PlafondValoreAcquisti = liquidazioneIvaTotale.Sum(Function(l) l.PlafondValoreAcquisti)
        liqIva.PlafondValoreAcquistiGruppoIva1 = liquidazioneIvaTotale.Sum(Function(l) l.PlafondValoreAcquistiGruppoIva1)
        liqIva.PlafondValoreAcquistiGruppoIva2 = liquidazioneIvaTotale.Sum(Function(l) l.PlafondValoreAcquistiGruppoIva2)
    End Sub

    ''' <summary>
    ''' Nets a debit/credit pair. The absolute difference goes to debito when credito is larger,
    ''' otherwise to credito; equal values give 0 and 0. Example without swap: debito 100, credito
    ''' 40 gives diff -60, so debito = 0 and credito = 60. Example with doSwap: the same inputs end
    ''' as debito 60, credito 0.
    ''' </summary>
    Friend Shared Sub SetDebitoCredito(ByRef debito As Decimal, ByRef credito As Decimal, doSwap As Boolean)
        Dim diff As Decimal = credito - debito
        Dim modulo As Decimal = Math.Abs(diff)
        If diff > 0 Then
            debito = modulo
            credito = 0.0
        Else
            debito = 0.0
            credito = modulo
        End If
        ' Swap exchanges the two ByRef values in place, so callers see the exchanged result.
        If doSwap Then Swap(debito, credito)
    End Sub

    Private Shared Sub Swap(ByRef v1 As Decimal, ByRef v2 As Decimal)
        Dim value As Decimal
        value = v1
        v1 = v2
        v2 = value
    End Sub

    ''' <summary>
    ''' Fills the carried-over credit and starting plafond. A period starting in January reads them
    ''' through GetCreditoAnnoPrecedenteEDatiPlafond, and the plafond date it returns is thrown
    ''' away. Other periods copy the previous settlement's TotaleImpostaCredito into
    ''' MesePrecedenteCredito and its PlafondResiduo into PlafondIniziale. When no previous
    ''' settlement is found, both are left unchanged.
    ''' </summary>
    Private Shared Sub FillCreditiPrecedentiPlafondIniziale(liqIva As LiquidazioneIVA, anno As Integer)
        If IsPrimaLiquidazioneDellAnnoOAnnuale(liqIva.Periodo, anno) Then
            Dim dataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond = Nothing
            ' The two liqIva properties are passed ByRef. VB copies each property into a temporary
            ' and writes it back after the call returns.
            GetCreditoAnnoPrecedenteEDatiPlafond(liqIva.Anno, liqIva.Periodo, liqIva.AnnoPrecedenteCredito, liqIva.PlafondIniziale, dataCalcoloPlafond)
        Else
            Dim liqIvaPrecedente As LiquidazioneIVA = GetLiquidazionePrecedente(liqIva.Periodo, liqIva.Anno, 1)
            If Not TypeOf liqIvaPrecedente Is LiquidazioneIvaSconosciuta Then
                liqIva.MesePrecedenteCredito = liqIvaPrecedente.TotaleImpostaCredito
                liqIva.PlafondIniziale = liqIvaPrecedente.PlafondResiduo
            End If
        End If
    End Sub
    '20150105
    Private Shared Function GetPaginaIniziale(dataInizialePeriodoStampa As Date, codicePeriodo As String) As Integer
        ' Works out the first page number of the printout. Any non-annual period starting in
        ' January restarts at page 1. With no settlement stored, numbering continues from the
        ' configured UltimaPaginaPrecedente. An annual settlement continues from the last
        ' settlement of its year, and anything else continues from the last settlement overall.
        ' Example: a previous PaginaFinale of 12 gives 13.
        Dim tipoperiodo As EnumModalitaIVA = ServiziStampeFiscali.GetPeriodo(codicePeriodo).TipoPeriodo
        If dataInizialePeriodoStampa.Month = 1 AndAlso tipoperiodo <> EnumModalitaIVA.Annuale Then
            Return 1
        Else
            ' GetLast is read first only to tell whether any settlement exists at all; the annual
            ' case then replaces it with the last settlement of the year.
            Dim last As LiquidazioneIVA = GetLast()
            If TypeOf (last) Is LiquidazioneIvaSconosciuta Then
                Return Context.RingParams.LiquidazioneIVA.UltimaPaginaPrecedente + 1
            Else
                If tipoperiodo = EnumModalitaIVA.Annuale Then
                    last = GetLastByAnno(dataInizialePeriodoStampa.Year)
                End If
                Return last.PaginaFinale + 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Loads the per-VAT-code summary dataset for the period's date window. The configuration
    ''' options for register split, codes with postings only and active codes only are passed
    ''' through, together with the settlement's date basis and active registers.
    ''' </summary>
    Private Shared Function GetDataSetRiepilogoIva(liqIva As LiquidazioneIVA,
        anno As Integer, periodo As PeriodoIva) As DsRptLiquidazioneIVA
        Dim dataInizio As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo.CodPeriodo, anno)
        Dim dataFine As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo.CodPeriodo, anno)
        Dim registriAttivi As IList(Of RegistroIvaDefinizione) = GetRegistriAttivi(liqIva.Periodo, liqIva.Anno)
        Return DAL.LiquidazioneIvaDM.RiepilogoIva.GetDataSetRiepilogoIva(dataInizio, dataFine,
                                                    Context.RingParams.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva,
                                                    Context.RingParams.LiquidazioneIVA.SuddividiRiepilogoPerRegistro,
                                                    Context.RingParams.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni,
                                                    Context.RingParams.LiquidazioneIVA.StampaSoloCodiciIvaAttivi,
                                                    False, liqIva.TipoData,
                                                    registriAttivi)
    End Function

    ''' <summary>
    ''' Builds the Crystal report: the summary dataset is its data source and every settlement total
    ''' is passed as a named parameter. Each name used in SetParameterValue must match a parameter
    ''' defined in rptLiquidazioneIVA.
    ''' </summary>
    Public Shared Function GetReport(liqIva As LiquidazioneIVA, anno As Integer, periodo As PeriodoIva) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim company As SAPbobsCOM.AdminInfo = Common.AddOn.GetAdminInfo
        Dim dataInizio As Date = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo.CodPeriodo, anno)
        Dim dataFine As Date = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo.CodPeriodo, anno)
        Dim rpt As New rptLiquidazioneIVA
        rpt.SetDataSource(GetDataSetRiepilogoIva(liqIva, anno, periodo))

        ' When the summary is not split by register, every area (except page header and footer)
        ' that contains the register group header or footer section is flagged
        ' hide-for-drill-down. The check stops at the first matching section of each area.
        If Not Context.RingParams.LiquidazioneIVA.SuddividiRiepilogoPerRegistro Then
            For Each area As CrystalDecisions.CrystalReports.Engine.Area In rpt.ReportDefinition.Areas
                If area.Kind <> CrystalDecisions.Shared.AreaSectionKind.PageFooter AndAlso
                    area.Kind <> CrystalDecisions.Shared.AreaSectionKind.PageHeader Then
                    For Each sect As CrystalDecisions.CrystalReports.Engine.Section In area.Sections
                        If sect.Name = rpt.ghNomeRegistroIva.Name OrElse
                            sect.Name = rpt.gfNomeRegistroIva.Name Then
                            area.AreaFormat.EnableHideForDrillDown = True
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        ' Company name, address and the two tax identifiers come from the company's admin info.
        rpt.SetParameterValue("CompanyName", company.CompanyName)
        rpt.SetParameterValue("CompanyAddress", company.Address)
        rpt.SetParameterValue("PartitaIVA", company.FederalTaxID)
        rpt.SetParameterValue("CodiceFiscale", company.FederalTaxID2)
        rpt.SetParameterValue("DataDa", dataInizio)
        rpt.SetParameterValue("DataA", dataFine)
        rpt.SetParameterValue("Anno", dataInizio.ToString("yyyy"))
        rpt.SetParameterValue("NomePeriodo", periodo.DesPeriodo)
        rpt.SetParameterValue("IvaVenditeD", liqIva.IvaVenditeDebito)
        rpt.SetParameterValue("IvaVenditeC", liqIva.IvaVenditeCredito)
        rpt.SetParameterValue("ScissionePagC", liqIva.ScissionePagamentiCredito)
        rpt.SetParameterValue("IvaVenditeDiffD", liqIva.IvaVenditeDifferitaDebito)
        rpt.SetParameterValue("IvaVenditeDiffC", liqIva.IvaVenditeDifferitaCredito)
        rpt.SetParameterValue("IvaCorrispettiviD", liqIva.IvaCorrispettiviDebito)
        rpt.SetParameterValue("IvaCorrispettiviC", liqIva.IvaCorrispettiviCredito)
        rpt.SetParameterValue("IvaAcquistiD", liqIva.IvaAcquistiDebito)
        rpt.SetParameterValue("IvaAcquistiC", liqIva.IvaAcquistiCredito)
        rpt.SetParameterValue("IvaAcquistiDiffD", liqIva.IvaAcquistiDifferitaDebito)
        rpt.SetParameterValue("IvaAcquistiDiffC", liqIva.IvaAcquistiDifferitaCredito)
        rpt.SetParameterValue("IvaAutofattCeeD", liqIva.IvaAutofattureCeeDebito)
        rpt.SetParameterValue("IvaAutofattCeeC", liqIva.IvaAutofattureCeeCredito)
        rpt.SetParameterValue("IvaAutofattD", liqIva.IvaAutofattureDebito)
        rpt.SetParameterValue("IvaAutofattC", liqIva.IvaAutofattureCredito)
        rpt.SetParameterValue("IvaArt74D", liqIva.IvaArt74Debito)
        rpt.SetParameterValue("IvaArt74C", liqIva.IvaArt74Credito)
        rpt.SetParameterValue("IvaRevChaD", liqIva.IvaReverseChargeDebito)
        rpt.SetParameterValue("IvaRevChaC", liqIva.IvaReverseChargeCredito)
        rpt.SetParameterValue("ErroreMesePrecD", liqIva.ErroreMesePrecedenteDebito)
        rpt.SetParameterValue("ErroreMesePrecC", liqIva.ErroreMesePrecedenteCredito)
        rpt.SetParameterValue("MesePrecC", liqIva.MesePrecedenteCredito)
        rpt.SetParameterValue("NonPagatoMesePrecD", liqIva.NonPagatoMesePrecedenteDebito)
        rpt.SetParameterValue("AnnoPrecC", liqIva.AnnoPrecedenteCredito)
        rpt.SetParameterValue("AccontoVersatoC", liqIva.AccontoVersatoCredito)
        rpt.SetParameterValue("VariazioniD", liqIva.VariazioniDebito)
        rpt.SetParameterValue("VariazioniC", liqIva.VariazioniCredito)
        rpt.SetParameterValue("DescVariazioni", liqIva.DescrizioneVariazioni)
        rpt.SetParameterValue("RimbCompD", liqIva.RimborsoCompensazioneDebito)
        rpt.SetParameterValue("SommaD", liqIva.SommaDebito)
        rpt.SetParameterValue("SommaC", liqIva.SommaCredito)
        rpt.SetParameterValue("PercInteresseTrim", liqIva.PercInteresseTrimestrale)
        rpt.SetParameterValue("ImpIntTrim", liqIva.ImportoInteresseTrimestraleDebito)
        rpt.SetParameterValue("TotImpD", liqIva.TotaleImpostaDebito)
        rpt.SetParameterValue("TotImpC", liqIva.TotaleImpostaCredito)
        rpt.SetParameterValue("ImportoPagato", liqIva.ImportoPagato)
        ' A settlement with no payment date passes an empty string instead of a date.
        If liqIva.DataPagamento.HasValue Then
            rpt.SetParameterValue("DataPagamento", liqIva.DataPagamento)
        Else
            rpt.SetParameterValue("DataPagamento", String.Empty)
        End If
        rpt.SetParameterValue("MotivoPagamento", liqIva.MotivoPagamento)
        rpt.SetParameterValue("UfficioImposte", liqIva.UfficioImposte)
        rpt.SetParameterValue("ModalitaPagamento", liqIva.ModalitaPagamento)
        rpt.SetParameterValue("PlafondIniziale", liqIva.PlafondIniziale)
        rpt.SetParameterValue("PlafondValoreAcquisti", liqIva.PlafondValoreAcquisti)
        ' The report reads the descriptions of the first two plafond VAT groups, so
        ' ServiziPlafond.GruppiIva must hold at least two entries or this indexing throws.
        rpt.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva1", ServiziPlafond.GruppiIva(0).Descrizione)
        rpt.SetParameterValue("PlafondValoreAcquistiGruppoIva1", liqIva.PlafondValoreAcquistiGruppoIva1)
        rpt.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva2", ServiziPlafond.GruppiIva(1).Descrizione)
        rpt.SetParameterValue("PlafondValoreAcquistiGruppoIva2", liqIva.PlafondValoreAcquistiGruppoIva2)
        rpt.SetParameterValue("PlafondResiduo", liqIva.PlafondResiduo)
        '20150105
        rpt.SetParameterValue("PaginaIniziale", liqIva.PaginaIniziale)

        Return rpt
    End Function

    ''' <summary>
    ''' Renders the settlement to a PDF byte array. For a first print (ristampa False) it also
    ''' stores the last page number on the saved record, so the next settlement can continue the
    ''' page numbering.
    ''' </summary>
    Public Shared Function StampaInPdf(liqiva As LiquidazioneIVA, anno As Integer,
        periodo As PeriodoIva, ristampa As Boolean) As Byte()
        Dim totPag As Integer
        Dim bs As Stream
        ' The page count must be read before the Using block disposes the report. The export runs
        ' first, so the report has been fully generated when the count is read.
        Using rpt As ReportDocument = ServiziLiquidazioneIva.GetReport(liqiva, anno, periodo)
            bs = rpt.ExportToStream(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat)
            totPag = Common.Servizi.ServiziCrystalReport.GetLastPageNumber(rpt)
        End Using
        Dim bf As Byte()
        ' The export stream is copied into a MemoryStream to get a plain byte array, and is
        ' disposed once copied.
        Using bs
            Using ms As New MemoryStream
                bs.CopyTo(ms)
                bf = ms.ToArray
            End Using
        End Using
        ' A reprint leaves the stored last page unchanged, so reprinting an old settlement does
        ' not change the numbering of later ones.
        If Not ristampa Then
            AggiornaPaginaFinale(liqiva, totPag)
        End If
        Return bf
    End Function

    ''' <summary>
    ''' Stores PaginaFinale on the object and on the saved record. The record is found by Code =
    ''' liqIva.Id, so the settlement must already have an Id.
    ''' </summary>
    Public Shared Sub AggiornaPaginaFinale(liqIva As LiquidazioneIVA, totalePagine As Integer)
        ' Example: PaginaIniziale 13 and 4 printed pages give PaginaFinale 16.
        liqIva.PaginaFinale = totalePagine + liqIva.PaginaIniziale - 1

        ' The record is read and updated through the DI API general service named in the call, not
        ' through the DAL; only the U_PaginaFine field is changed.
        Dim gs As SAPbobsCOM.GeneralService = Context.Company.GetCompanyService.GetGeneralService("BRABENEX_LiqIva")
        Dim params As SAPbobsCOM.GeneralDataParams = gs.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralDataParams)
        params.SetProperty("Code", liqIva.Id)
        Dim gd As SAPbobsCOM.GeneralData = gs.GetByParams(params)
        gd.SetProperty("U_PaginaFine", liqIva.PaginaFinale)
        gs.Update(gd)
    End Sub

    ''' <summary>
    ''' Sums taxable purchases per plafond VAT group for the window, using the settlement's plafond
    ''' date basis. The total covers all groups returned. Each of the first two groups gets its own
    ''' figure, and a group absent from the result gets 0 through FirstOrDefault.
    ''' </summary>
    Private Shared Sub FillPlafond(liqIva As LiquidazioneIVA, dataInizio As Date, dataFine As Date)
        Dim imponibilePerGruppo As IList(Of DtoPlafond) =
                    DAL.PlafondDM.GetImponibilePerGruppo(dataInizio, dataFine, ServiziPlafond.GruppiIva.ToArray, liqIva.PlafondDataCalcolo)
        liqIva.PlafondValoreAcquisti =
            imponibilePerGruppo.Select(Function(p) p.Imponibile).Sum
        liqIva.PlafondValoreAcquistiGruppoIva1 =
            imponibilePerGruppo.Where(Function(p) p.CodiceGruppoIva = ServiziPlafond.GruppiIva(0).Codice).
                Select(Function(p) p.Imponibile).FirstOrDefault
        liqIva.PlafondValoreAcquistiGruppoIva2 =
            imponibilePerGruppo.Where(Function(p) p.CodiceGruppoIva = ServiziPlafond.GruppiIva(1).Codice).
                Select(Function(p) p.Imponibile).FirstOrDefault
    End Sub

    ''' <summary>
    ''' Appends a warning to Avvisi when documents posted in the window have a document date before
    ''' the window's start. The date is printed in the current culture's short format.
    ''' </summary>
    Private Shared Sub SetAvvisiPlafond(liqIva As LiquidazioneIVA, dataInizio As Date, dataFine As Date)
        Dim esistonoDocsConDataDoc As Boolean =
            DAL.PlafondDM.EsistonoDocumentiConDataPrecedente(dataInizio, dataFine, ServiziPlafond.GruppiIva.ToArray)
        If esistonoDocsConDataDoc Then
            liqIva.Avvisi &= "Plafond: esistono documenti registrati nel periodo in esame la cui data documento è antecedente al " &
                dataInizio.ToString("d") & "." & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' True whenever the period starts in January, which covers the first monthly or quarterly
    ''' period of a year as well as a period spanning the year from January.
    ''' </summary>
    Private Shared Function IsPrimaLiquidazioneDellAnnoOAnnuale(periodo As String, anno As Integer) As Boolean
        Return ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno).Month = 1
    End Function

    ''' <summary>
    ''' Returns the settlement for the period before this one in the same year, or a
    ''' LiquidazioneIvaSconosciuta instance when there is none. An ApplicationException from
    ''' GetPeriodoPrecedente is swallowed and leaves the code empty, and any other exception is
    ''' rethrown.
    ''' </summary>
    Private Shared Function GetLiquidazionePrecedente(periodo As String, anno As Integer, meseInizioPeriodoDichiarazione As Integer) As LiquidazioneIVA
        Dim periodoPrecedente As String = ""
        Try
            periodoPrecedente = ServiziStampeFiscali.GetPeriodoPrecedente(periodo, anno, meseInizioPeriodoDichiarazione)
        Catch ax As ApplicationException
        Catch ex As Exception
            Throw
        End Try
        Dim liqIva As LiquidazioneIVA
        ' An empty code means no previous period was found, so the lookup is skipped.
        If periodoPrecedente <> "" Then
            liqIva = DAL.LiquidazioneIvaDM.GetByKey(anno, periodoPrecedente)
        Else
            liqIva = New LiquidazioneIvaSconosciuta
        End If
        Return liqIva
    End Function

    ''' <summary>
    ''' Lookup by year and period code; callers test the result for LiquidazioneIvaSconosciuta.
    ''' </summary>
    Public Shared Function GetByKey(anno As Integer, periodo As String) As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetByKey(anno, periodo)
    End Function
    ''' <summary>
    ''' Returns the most recent stored settlement; ValidaProgressivo, GetPaginaIniziale and
    ''' IsEliminabileModificabile depend on it.
    ''' </summary>
    Public Shared Function GetLast() As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetLast()
    End Function
    Public Shared Function GetLastByAnno(anno As Integer) As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetLast(anno)
    End Function

    ''' <summary>
    ''' Only the most recent settlement (same period and year as GetLast) may be changed or deleted,
    ''' as may any annual one or any when none is stored. Later settlements read their predecessor's
    ''' credit, residual plafond and last page, so changing an earlier one would leave them
    ''' inconsistent.
    ''' </summary>
    Public Shared Function IsEliminabileModificabile(e As LiquidazioneIVA) As Boolean
        If ServiziStampeFiscali.GetPeriodo(e.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then Return True
        Dim last As LiquidazioneIVA = GetLast()
        If TypeOf (last) Is LiquidazioneIvaSconosciuta Then Return True
        Dim codiceUltimoPeriodoLiquidato As String = last.Periodo
        Dim annoUltimoPeriodoLiquidato As Integer = last.Anno
        If e.Periodo = codiceUltimoPeriodoLiquidato AndAlso
            e.Anno = annoUltimoPeriodoLiquidato Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Supplies the opening credit, starting plafond and plafond date basis. For an annual period
    ''' it copies them from the stored settlement of the year's first period (by the configured
    ''' mode), and falls back to configuration when that settlement is missing. Non-annual periods
    ''' always take the configured credit and plafond and the enum's default date basis.
    ''' </summary>
    Private Shared Sub GetCreditoAnnoPrecedenteEDatiPlafond(anno As Integer, codicePeriodo As String,
                    ByRef credito As Decimal, ByRef plafondIniziale As Decimal,
                     ByRef dataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond)
        If ServiziStampeFiscali.GetPeriodo(codicePeriodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Dim primoPeriodo As String = ServiziStampeFiscali.GetPrimoPeriodo(Context.RingParams.LiquidazioneIVA.Modalita).CodPeriodo
            Dim liqivaPrimoPeriodo As LiquidazioneIVA = GetByKey(anno, primoPeriodo)
            ' With no first-period settlement stored, the configured figures are used and the date
            ' basis is left for the user to choose.
            If TypeOf liqivaPrimoPeriodo Is LiquidazioneIvaSconosciuta Then
                credito = Context.RingParams.LiquidazioneIVA.CreditoAnnoPrecedente
                plafondIniziale = Context.RingParams.Plafond.PlafondIniziale
                dataCalcoloPlafond = Nothing
            Else
                credito = liqivaPrimoPeriodo.AnnoPrecedenteCredito
                plafondIniziale = liqivaPrimoPeriodo.PlafondIniziale
                dataCalcoloPlafond = liqivaPrimoPeriodo.PlafondDataCalcolo
            End If
        Else
            ' The configured previous-year credit and starting plafond apply to every
            ' first-of-year non-annual period.
            credito = Context.RingParams.LiquidazioneIVA.CreditoAnnoPrecedente
            plafondIniziale = Context.RingParams.Plafond.PlafondIniziale
            dataCalcoloPlafond = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Builds an F24 payment file for a settlement through the F24 flow library: a header record,
    ''' one delegation with taxpayer, tax-office, payment and attestation data, then the file is
    ''' written.
    ''' </summary>
    Public Class F24Telematico
        ''' <summary>
        ''' Checks every required field in a fixed order and returns the first message. Dates are
        ''' tested with AddOn.DateIsNull.
        ''' </summary>
        Private Shared Function ValidaGeneraFile(liq As LiquidazioneIVA, dataCreazione As Date, valori As ValoriDefaultF24Telematico,
                                                    codiceFiscaleContribuente As String, ragioneSocialeContribuente As String, dataPagamento As Date,
                                                    ByRef messaggioValidazione As String) As Boolean
            messaggioValidazione = ""
            If AddOn.DateIsNull(dataCreazione) Then
                messaggioValidazione = "Indicare la data di creazione."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.Intestazione_CodiceSiaMittente) Then
                messaggioValidazione = "Indicare il codice SIA del mittente."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.Intestazione_CodiceSiaVeicolatore) Then
                messaggioValidazione = "Indicare il codice SIA del veicolatore."
                Return False
            End If
            If String.IsNullOrWhiteSpace(codiceFiscaleContribuente) Then
                messaggioValidazione = "Indicare il codice fiscale del contribuente."
                Return False
            End If
            If String.IsNullOrWhiteSpace(ragioneSocialeContribuente) Then
                messaggioValidazione = "Indicare la ragione sociale del contribuente."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.DomicilioFiscale_Comune) Then
                messaggioValidazione = "Indicare il comune del domicilio fiscale."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.DomicilioFiscale_Provincia) Then
                messaggioValidazione = "Indicare la provincia del domicilio fiscale."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.DomicilioFiscale_Indirizzo) Then
                messaggioValidazione = "Indicare l'indirizzo del domicilio fiscale."
                Return False
            End If
            If AddOn.DateIsNull(dataPagamento) Then
                messaggioValidazione = "Indicare la data del pagamento."
                Return False
            End If
            ' A bank account id of -1 means no bank has been chosen.
            If valori.Pagamento_IdContoBancaInternaPassiva = -1 Then
                messaggioValidazione = "Indicare la banca passiva."
                Return False
            End If
            ' Comparing an enum with Nothing in VB compares it with the enum's zero value, so a
            ' field that holds zero counts as not set.
            If valori.Pagamento_Firmatario = Nothing Then
                messaggioValidazione = "Indicare il firmatario."
                Return False
            End If
            If valori.Pagamento_TitolarePagamento = Nothing Then
                messaggioValidazione = "Indicare il titolare del pagamento."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.Pagamento_CodiceFiscaleTitolare) Then
                messaggioValidazione = "Indicare il codice fiscale del titolare del pagamento."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.AttestazionePagamento_CodiceFiscaleMittente) Then
                messaggioValidazione = "Indicare il codice fiscale del mittente per attestazione pagamento."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.AttestazionePagamento_AbiMittente) Then
                messaggioValidazione = "Indicare l'ABI della banca proponente."
                Return False
            End If
            If String.IsNullOrWhiteSpace(valori.AttestazionePagamento_CabMittente) Then
                messaggioValidazione = "Indicare il CAB della banca proponente."
                Return False
            End If
            If valori.AttestazionePagamento_DestinatarioStampa_Destinatario = Nothing Then
                messaggioValidazione = "Indicare il destinatario della stampa."
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds the name as Anno_Periodo_progressivo.F24; for example, year Y, period code P and
        ''' progressivo 3 give "Y_P_3.F24".
        ''' </summary>
        Public Shared Function BuildFileName(liquidazione As LiquidazioneIVA, progressivo As Integer) As String
            Return String.Format("{0}_{1}_{2}.F24", liquidazione.Anno, liquidazione.Periodo, progressivo)
        End Function

        ''' <summary>
        ''' Validates, loads the paying bank account, then fills the flow in order: header,
        ''' delegation, tax line, payment, attestation. Throws ValidationException for missing data
        ''' or an unknown bank id; nomeFile is the full path written at the end.
        ''' </summary>
        Public Shared Sub GeneraFile(liq As LiquidazioneIVA, dataCreazione As Date, nomeFile As String, valori As ValoriDefaultF24Telematico,
                                     codiceFiscaleContribuente As String, ragioneSocialeContribuente As String, protocolloUnivoco As Integer, dataPagamento As Date)
            Dim messaggioValidazione As String = ""
            If Not ValidaGeneraFile(liq, dataCreazione, valori, codiceFiscaleContribuente, ragioneSocialeContribuente, dataPagamento,
                                    messaggioValidazione) Then
                Throw New ValidationException(messaggioValidazione)
            End If
            'banca passiva
            Dim hba As SAPbobsCOM.HouseBankAccounts = Context.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts)
            ' The house bank account supplies the bank code for the header and the branch, account
            ' number and control key for the payment.
            If Not hba.GetByKey(valori.Pagamento_IdContoBancaInternaPassiva) Then
                Throw New ValidationException(String.Format("Banca interna {0} non trovata.", valori.Pagamento_IdContoBancaInternaPassiva))
            End If

            'flusso
            Dim fF24 As New PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.FlussoF24
            ' Only the file name part of nomeFile goes into the header record; the full path is
            ' used for writing.
            fF24.SetRecordTesta(valori.Intestazione_CodiceSiaMittente, hba.BankCode, dataCreazione, IO.Path.GetFileName(nomeFile), "", valori.Intestazione_CodiceSiaVeicolatore)

            'delega
            Dim delega As PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.DelegaF24 = fF24.IstanziaNuovaDelega()
            ' Only tax code, name and the unique protocol number are filled here; the other
            ' taxpayer fields are passed empty.
            delega.SetDatiContribuente(codiceFiscaleContribuente, ragioneSocialeContribuente, "", "", "", "", "", Nothing, protocolloUnivoco)
            delega.SetDomicilioFiscaleAltriDati(valori.DomicilioFiscale_Comune, valori.DomicilioFiscale_Provincia, valori.DomicilioFiscale_Indirizzo,
                                                dataPagamento, valori.Contribuente_PeriodoImpostaAnnoSolare, valori.Contribuente_SecondoCodiceFiscale,
                                                valori.Contribuente_CodiceIdentificativo)
            'codice tributo
            Dim codTributo As PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario
            ' The tax code and the sezione string depend on the period type and, for quarterly and
            ' monthly periods, on the period's starting month.
            Dim sezione As String = ""
            Dim pp As PeriodoIva = ServiziStampeFiscali.GetPeriodo(liq.Periodo)
            Select Case pp.TipoPeriodo
                Case EnumModalitaIVA.Annuale
                    codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6099
                    ' Annual periods use "0101" followed by the year; quarterly and monthly
                    ' periods use "0000" followed by the year.
                    sezione = "0101" & liq.Anno
                Case EnumModalitaIVA.Trimestrale
                    ' Quarters are chosen by starting month 1, 4, 7 or 10; any other month leaves
                    ' codTributo at its default value.
                    Select Case pp.MeseInizio
                        Case 1
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6031
                        Case 4
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6032
                        Case 7
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6033
                        Case 10
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6034
                    End Select
                    sezione = "0000" & liq.Anno
                Case EnumModalitaIVA.Mensile
                    Select Case pp.MeseInizio
                        Case 1
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6001
                        Case 2
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6002
                        Case 3
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6003
                        Case 4
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6004
                        Case 5
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6005
                        Case 6
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6006
                        Case 7
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6007
                        Case 8
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6008
                        Case 9
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6009
                        Case 10
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6010
                        Case 11
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6011
                        Case 12
                            codTributo = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TributoSezioneErario.Iva_a6012
                    End Select
                    sezione = "0000" & liq.Anno
            End Select
            ' The amount paid is the settlement's TotaleImpostaDebito, entered as a single tax
            ' line with zero credit.
            delega.AddErario(codTributo, sezione, liq.TotaleImpostaDebito, 0, "", "")
            'pagamento
            Dim firmatario As PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.FlagFirmatario
            ' Maps the stored enum to the library's flag; the Nothing branch leaves the default,
            ' which validation has already excluded.
            Select Case valori.Pagamento_Firmatario
                Case Nothing
                Case ValoriDefaultF24Telematico.EnFirmatario.Contribuente_AC
                    firmatario = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.FlagFirmatario.Contribuente_AC
                Case ValoriDefaultF24Telematico.EnFirmatario.Gestore_DC
                    firmatario = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.FlagFirmatario.Gestore_DC
            End Select
            Dim titolarePagamento As PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TitolarePagamento
            Select Case valori.Pagamento_TitolarePagamento
                Case Nothing
                Case ValoriDefaultF24Telematico.EnTitolarePagamento.Contribuente_0
                    titolarePagamento = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TitolarePagamento.Contribuente_0
                Case ValoriDefaultF24Telematico.EnTitolarePagamento.Contribuente_1
                    titolarePagamento = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.TitolarePagamento.Contribuente_1
            End Select
            ' The payment is debited from the bank account loaded above; the signer, payer and the
            ' payer's tax code come from valori.
            delega.SetPagamento(hba.Branch, hba.AccNo, hba.ControlKey, firmatario, valori.Pagamento_CodiceFiscaleTitolare, titolarePagamento)
            'attestazione pagamento
            Dim destinatario As PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.DestinatarioStampa
            Select Case valori.AttestazionePagamento_DestinatarioStampa_Destinatario
                Case Nothing
                Case ValoriDefaultF24Telematico.EnDestinatarioStampa.Contribuente_0
                    destinatario = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.DestinatarioStampa.Contribuente_0
                Case ValoriDefaultF24Telematico.EnDestinatarioStampa.Proponente_1
                    destinatario = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.DestinatarioStampa.Proponente_1
            End Select
            delega.SetGestioneInvioAttestazionePagamento(valori.AttestazionePagamento_CodiceFiscaleMittente,
                                                         valori.AttestazionePagamento_AbiMittente, valori.AttestazionePagamento_CabMittente,
                                                         "",
                                                         destinatario, valori.AttestazionePagamento_DestinatarioStampa_Denominazione)
            ' Address details for the printed attestation are added only when it goes to the
            ' proposing bank.
            If destinatario = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati.DestinatarioStampa.Proponente_1 Then
                delega.SetInformazioniAggiuntiveDestinatarioStampa(valori.AttestazionePagamento_DestinatarioStampa_CAP,
                                                                   valori.AttestazionePagamento_DestinatarioStampa_Comune,
                                                                   valori.AttestazionePagamento_DestinatarioStampa_Provincia,
                                                                   valori.AttestazionePagamento_DestinatarioStampa_Indirizzo)
            End If
            ' The delegation is added to the flow, and the complete flow is then written to
            ' nomeFile.
            fF24.AddDelega(delega)
            'salvataggio su file
            fF24.ScriviFile(nomeFile)
        End Sub
    End Class

End Class
