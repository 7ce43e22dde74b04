' Creates offsetting journal entries when a purchase invoice is booked in a different fiscal year
' from the goods receipts it was copied from. CreaPrimeNotaCompensazione loads the invoice and
' calls PuoCreareDocumentiCompensazione, which loads the source receipts and gates the work on
' period, line-count and quantity checks. CreaPrimeNota then totals receipt and invoice amounts
' per receipt-line account and works out the difference. Inside one DI API transaction it posts a
' journal entry in the receipts' period and a mirror entry in the invoice's period. It then links
' the two entries, and rolls everything back if any step fails.
Imports VELLANIA.Common
Imports VELLANIA.Common.BO
Imports VELLANIA.Common.Context
Imports VELLANIA.Common.DAL

Public Class ServiziCompensazioneContiAcquisti

    ''' <summary>
    ''' Per-account accumulator: receipt line totals and invoice line totals booked against the same
    ''' receipt-line account code.
    ''' </summary>
    Private Class Conto
        Public Property SommaEntrataMerce As Decimal
        Public Property SommaFattura As Decimal
        ''' <summary>
        ''' Positive when the invoice costs more than the receipts, e.g. invoice 105 against receipt
        ''' 100 gives 5; negative when it costs less.
        ''' </summary>
        Public ReadOnly Property Delta As Decimal
            Get
                Return SommaFattura - SommaEntrataMerce
            End Get
        End Property
    End Class

#Region " crea prime nota compensazione "

#Region " trova entrate merci origine documenti "

    ''' <summary>
    ''' Collects the distinct BaseEntry values of the invoice's item lines that point to goods
    ''' receipts, keeping first-seen order. It then loads one Documents object per receipt and
    ''' throws if any receipt cannot be loaded.
    ''' </summary>
    Private Shared Function GetEntrateMerciOrigine(fatAcq As SAPbobsCOM.Documents) As IList(Of SAPbobsCOM.Documents)
        Dim entrateTrovate As New List(Of Integer)()
        Dim elenco As New List(Of SAPbobsCOM.Documents)()

        For i As Integer = 0 To fatAcq.Lines.Count - 1
            fatAcq.Lines.SetCurrentLine(i)
            If fatAcq.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item AndAlso fatAcq.Lines.BaseType = SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes AndAlso Not entrateTrovate.Contains(fatAcq.Lines.BaseEntry) Then
                entrateTrovate.Add(fatAcq.Lines.BaseEntry)
            End If
        Next

        For Each docEntry As Integer In entrateTrovate
            Dim entrateMerci As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes)
            If entrateMerci.GetByKey(docEntry) Then
                elenco.Add(entrateMerci)
            Else
                Throw New ApplicationException("Entrata merce con DocEntry " & docEntry & " non trovata.")
            End If
        Next

        Return elenco
    End Function

    ''' <summary>
    ''' Returns the receipt's Lines cursor positioned on the matching LineNum, not a copy, so the
    ''' caller must read it before that receipt's lines are repositioned. A missing receipt makes
    ''' First throw InvalidOperationException; a missing line throws ApplicationException.
    ''' </summary>
    Private Shared Function GetEntrataDocLine(entrate As IList(Of SAPbobsCOM.Documents), idEntrata As Integer, lineNum As Integer) As SAPbobsCOM.Document_Lines
        Dim entrata = entrate.First(Function(e) e.DocEntry = idEntrata)
        For i As Integer = 0 To entrata.Lines.Count - 1
            entrata.Lines.SetCurrentLine(i)
            If entrata.Lines.LineNum = lineNum Then Return entrata.Lines
        Next

        Throw New ApplicationException("Riga entrata merci non trovata.")
    End Function

#End Region

    ''' <summary>
    ''' Both the B1 setting and the Ring service setting must be on.
    ''' </summary>
    Public Shared Function FunzioneAbilitata() As Boolean
        If B1Params.UtilizzareSistemaRegistrazioneContiAcquisti AndAlso RingParams.Servizi.CreaPrimaNotaCompensazioneContiAcquisti Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' entrate is filled only when every item line comes from a receipt; otherwise it keeps the
    ''' caller's value. AndAlso short-circuits, so the checks run in order and later ones assume the
    ''' earlier ones passed.
    ''' </summary>
    Private Shared Function PuoCreareDocumentiCompensazione(fatAcq As SAPbobsCOM.Documents, ByRef entrate As IList(Of SAPbobsCOM.Documents)) As Boolean
        If FatturaAcquistoDerivaDaEntrataMerce(fatAcq) Then

            entrate = GetEntrateMerciOrigine(fatAcq)
            If PeriodiFiscaliDifferenti(fatAcq, entrate) AndAlso VerificaPeriodiFiscaliEntrateMerci(entrate) AndAlso VerificaNumeroRighe(fatAcq, entrate) AndAlso QuantitaUguali(fatAcq, entrate) Then

                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' True only if no item line has a base other than a goods receipt. An invoice with no item
    ''' lines also returns True, but then the period check below rejects the empty receipt list.
    ''' </summary>
    Private Shared Function FatturaAcquistoDerivaDaEntrataMerce(fatAcq As SAPbobsCOM.Documents) As Boolean
        For i As Integer = 0 To fatAcq.Lines.Count - 1
            fatAcq.Lines.SetCurrentLine(i)
            If fatAcq.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item AndAlso fatAcq.Lines.BaseType <> SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Every receipt must differ from the invoice both in financial period and in the FinancYear of
    ''' the resolved period categories. One receipt in the same period or the same fiscal year
    ''' returns False.
    ''' </summary>
    Private Shared Function PeriodiFiscaliDifferenti(fatAcq As SAPbobsCOM.Documents, entrate As IList(Of SAPbobsCOM.Documents)) As Boolean
        For Each entrata As SAPbobsCOM.Documents In entrate
            If fatAcq.FinancialPeriod = entrata.FinancialPeriod Then
                Return False
            Else
                Dim catPeriodoEntrata As PeriodCategory = PeriodsCategoryDM.GetByCategory(PeriodoContabileDM.GetCategoryByKey(entrata.FinancialPeriod))
                Dim catPeriodoFattura As PeriodCategory = PeriodsCategoryDM.GetByCategory(PeriodoContabileDM.GetCategoryByKey(fatAcq.FinancialPeriod))

                If catPeriodoEntrata.FinancYear = catPeriodoFattura.FinancYear Then Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Requires exactly one distinct period across all receipts, so an empty list yields 0 and
    ''' fails. This is what lets CreaPrimeNota date the first entry from the first receipt alone.
    ''' </summary>
    Private Shared Function VerificaPeriodiFiscaliEntrateMerci(entrate As IList(Of SAPbobsCOM.Documents)) As Boolean
        If entrate.Select(Function(Entrata) Entrata.FinancialPeriod).Distinct().Count() = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Item line count on the invoice must equal the total item line count over all receipts, e.g.
    ''' 3 invoice lines against receipts with 2 and 1 lines passes.
    ''' </summary>
    Private Shared Function VerificaNumeroRighe(fatAcq As SAPbobsCOM.Documents, entrate As IList(Of SAPbobsCOM.Documents)) As Boolean
        Dim righeFatAcq As Integer
        Dim righeEntrate As Integer

        For i As Integer = 0 To fatAcq.Lines.Count - 1
            fatAcq.Lines.SetCurrentLine(i)
            If fatAcq.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item Then
                righeFatAcq += 1
            End If
        Next

        For Each entrata In entrate
            For i As Integer = 0 To entrata.Lines.Count - 1
                entrata.Lines.SetCurrentLine(i)
                If entrata.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item Then
                    righeEntrate += 1
                End If
            Next
        Next

        Return righeFatAcq = righeEntrate
    End Function

    ''' <summary>
    ''' Each invoice item line must carry exactly the quantity of the receipt line it was copied
    ''' from, matched through BaseEntry and BaseLine.
    ''' </summary>
    Private Shared Function QuantitaUguali(fatAcq As SAPbobsCOM.Documents, entrate As IList(Of SAPbobsCOM.Documents)) As Boolean
        Dim riga As SAPbobsCOM.Document_Lines

        For i As Integer = 0 To fatAcq.Lines.Count - 1
            fatAcq.Lines.SetCurrentLine(i)
            If fatAcq.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item Then
                riga = GetEntrataDocLine(entrate, fatAcq.Lines.BaseEntry, fatAcq.Lines.BaseLine)
                If fatAcq.Lines.Quantity <> riga.Quantity Then Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Public entry point. It does nothing when the function is disabled, throws if the invoice is
    ''' missing, and returns silently when the invoice does not qualify.
    ''' </summary>
    Public Shared Sub CreaPrimeNotaCompensazione(docEntryFatturaAcquisto As Integer)
        If FunzioneAbilitata() Then
            Dim fattura As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)

            If fattura.GetByKey(docEntryFatturaAcquisto) Then
                Dim entrate As IList(Of SAPbobsCOM.Documents) = Nothing

                If PuoCreareDocumentiCompensazione(fattura, entrate) Then
                    CreaPrimeNota(fattura, entrate)
                End If
            Else
                Throw New ApplicationException("Fattura acquisto con DocEntry " & docEntryFatturaAcquisto & " non trovata.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The dictionary is keyed by receipt-line account code. Invoice amounts are assigned to the
    ''' account of their base receipt line, not to the invoice line's own account.
    ''' </summary>
    Private Shared Sub CreaPrimeNota(fatAcq As SAPbobsCOM.Documents, entrate As IList(Of SAPbobsCOM.Documents))
        Dim contiCarichi As New Dictionary(Of String, Conto)()
        Dim contoFatAcq As String = ""

        For Each e As SAPbobsCOM.Documents In entrate
            For i As Integer = 0 To e.Lines.Count - 1
                e.Lines.SetCurrentLine(i)
                If e.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item Then

                    If contiCarichi.ContainsKey(e.Lines.AccountCode) Then
                        ' LineTotal is a Double in the DI API, so it is converted to Decimal for
                        ' exact summing.
                        contiCarichi(e.Lines.AccountCode).SommaEntrataMerce += CDec(e.Lines.LineTotal)
                    Else
                        contiCarichi.Add(e.Lines.AccountCode, New Conto() With {.SommaEntrataMerce = e.Lines.LineTotal})
                    End If
                End If
            Next
        Next

        For i As Integer = 0 To fatAcq.Lines.Count - 1
            fatAcq.Lines.SetCurrentLine(i)
            If fatAcq.Lines.LineType = SAPbobsCOM.BoDocumentLineType.bodt_Item Then
                ' The receipt account is guaranteed to be in the dictionary because QuantitaUguali
                ' already resolved every invoice line to a receipt line.
                Dim riga As SAPbobsCOM.Document_Lines = GetEntrataDocLine(entrate, fatAcq.Lines.BaseEntry, fatAcq.Lines.BaseLine)
                contiCarichi(riga.AccountCode).SommaFattura += CDec(fatAcq.Lines.LineTotal)
                ' Ends holding the account of the last invoice item line; both entries use it for
                ' their balancing line.
                contoFatAcq = fatAcq.Lines.AccountCode
            End If
        Next

        ' Nothing to offset when every account already balances.
        If Not contiCarichi.Any(Function(c) c.Value.Delta <> 0) Then Return

        ' primo tracks whether the current journal line is the one the Lines collection already
        ' starts with; later lines need Lines.Add first.
        Dim primo As Boolean
        Dim primaNotaPeriodoPrecedente As SAPbobsCOM.JournalEntries
        Dim valuesred As Double
        Dim chiaveseguentevalue As Integer
        Dim primaNotaPeriodoCorrente As SAPbobsCOM.JournalEntries
        Dim chiavesecond As Integer

        Try
            Company.StartTransaction()

            '******************* prima nota periodo precedente *******************
            primo = True
            primaNotaPeriodoPrecedente = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
            ' All receipts share one period, so the first receipt's dates place this entry in that
            ' period.
            primaNotaPeriodoPrecedente.ReferenceDate = entrate.First().DocDate
            primaNotaPeriodoPrecedente.TaxDate = entrate.First().TaxDate
            primaNotaPeriodoPrecedente.Series = RingParams.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente

            For Each kvp As KeyValuePair(Of String, Conto) In contiCarichi.Where(Function(c) c.Value.Delta <> 0)
                If kvp.Value.Delta <> 0 Then
                    If Not primo Then primaNotaPeriodoPrecedente.Lines.Add()

                    primaNotaPeriodoPrecedente.Lines.AccountCode = kvp.Key

                    ' The previous-period entry debits a positive delta and credits a negative
                    ' one. With the 105/100 example, the account is debited 5.
                    valuesred = Convert.ToDouble(kvp.Value.Delta)
                    If valuesred > 0 Then
                        primaNotaPeriodoPrecedente.Lines.Debit = valuesred
                    Else
                        primaNotaPeriodoPrecedente.Lines.Credit = Math.Abs(valuesred)
                    End If

                    primo = False
                End If
            Next

            ' Balancing line: the sum of all deltas, posted to the invoice account on the opposite
            ' side. A +5 total is therefore credited 5, which keeps the entry balanced.
            Dim contoCompensazionePeriodoPrecedente As Decimal = contiCarichi.Sum(Function(c) c.Value.Delta)
            If contoCompensazionePeriodoPrecedente <> 0 Then
                primaNotaPeriodoPrecedente.Lines.Add()
                primaNotaPeriodoPrecedente.Lines.AccountCode = contoFatAcq
                If contoCompensazionePeriodoPrecedente > 0 Then
                    primaNotaPeriodoPrecedente.Lines.Credit = Convert.ToDouble(contoCompensazionePeriodoPrecedente)
                Else
                    primaNotaPeriodoPrecedente.Lines.Debit = Convert.ToDouble(Math.Abs(contoCompensazionePeriodoPrecedente))
                End If
            End If

            ' Padded then cut to exactly 50 characters, so Substring never fails on a short memo
            ' and a long one is truncated.
            primaNotaPeriodoPrecedente.Memo = ("Ring: compensaz. E.M. n° " & entrate.First().DocNum & " del " & entrate.First().DocDate.ToShortDateString()).PadRight(50).Substring(0, 50)

            ' A nonzero return from Add is turned into an exception carrying the DI API error,
            ' which sends control to the rollback below.
            If primaNotaPeriodoPrecedente.Add() <> 0 Then Throw New ApplicationException("Errore in creazione prima nota compensazione entrata merce: " & Company.GetLastErrorCode() & " " & Company.GetLastErrorDescription())

            ' Captured right after Add, since GetNewObjectKey reports the last object added; the
            ' second Add would replace it.
            chiaveseguentevalue = Company.GetNewObjectKey()


            '******************* prima nota periodo corrente *******************
            primaNotaPeriodoCorrente = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
            ' Dated with the invoice, so this entry falls in the invoice's period and reverses the
            ' first one there.
            primaNotaPeriodoCorrente.ReferenceDate = fatAcq.DocDate
            primaNotaPeriodoCorrente.TaxDate = fatAcq.TaxDate
            primaNotaPeriodoCorrente.Series = RingParams.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente

            primo = True
            For Each kvp As KeyValuePair(Of String, Conto) In contiCarichi.Where(Function(c) c.Value.Delta <> 0)
                If Not primo Then primaNotaPeriodoCorrente.Lines.Add()

                primaNotaPeriodoCorrente.Lines.AccountCode = kvp.Key

                ' Signs are the mirror of the first entry: positive deltas are credited here, so
                ' the 105/100 example credits the account 5.
                Dim valore As Double = Convert.ToDouble(kvp.Value.Delta)
                If valore > 0 Then
                    primaNotaPeriodoCorrente.Lines.Credit = valore
                Else
                    primaNotaPeriodoCorrente.Lines.Debit = Math.Abs(valore)
                End If

                primo = False
            Next

            ' Same sum as before, posted on the opposite side to the first entry's balancing line:
            ' +5 is debited to the invoice account.
            Dim contoCompensazionePeriodoCorrente As Decimal = contiCarichi.Sum(Function(c) c.Value.Delta)
            If contoCompensazionePeriodoCorrente <> 0 Then
                primaNotaPeriodoCorrente.Lines.Add()
                primaNotaPeriodoCorrente.Lines.AccountCode = contoFatAcq
                If contoCompensazionePeriodoCorrente > 0 Then
                    primaNotaPeriodoCorrente.Lines.Debit = Convert.ToDouble(contoCompensazionePeriodoCorrente)
                Else
                    primaNotaPeriodoCorrente.Lines.Credit = Convert.ToDouble(Math.Abs(contoCompensazionePeriodoCorrente))
                End If
            End If

            primaNotaPeriodoCorrente.Memo = ("Ring: compensaz. fat.acq. n° " & fatAcq.DocNum & " del " & fatAcq.DocDate.ToShortDateString()).PadRight(50).Substring(0, 50)

            If primaNotaPeriodoCorrente.Add() <> 0 Then Throw New ApplicationException("Errore in creazione prima nota compensazione fattura acquisto: " & Company.GetLastErrorCode() & " " & Company.GetLastErrorDescription())

            chiavesecond = Company.GetNewObjectKey()

            ' Linking runs inside the transaction, so a linking failure also rolls back both
            ' journal entries.
            CollegaPrimeNota(chiaveseguentevalue, chiavesecond)

            Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            ' Rolls back only if the transaction is still open, then rethrows the original
            ' exception to the caller.
            If Company.InTransaction Then Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            Throw
        End Try
    End Sub

#End Region

#Region " Collega prime nota "

    ''' <summary>
    ''' Records a journal-entry-type link from the previous-period entry key to the current-period
    ''' entry key.
    ''' </summary>
    Private Shared Sub CollegaPrimeNota(id1 As Integer, id2 As Integer)
        Dim collegamento As New BO.DocumentoCollegato() With {
            .ObjectType = SAPbobsCOM.BoObjectTypes.oJournalEntries,
            .IdOggetto1 = id1,
            .IdOggetto2 = id2
        }

        ServiziDocumentoCollegato.CreaCollegamento(collegamento)
    End Sub

#End Region


End Class
