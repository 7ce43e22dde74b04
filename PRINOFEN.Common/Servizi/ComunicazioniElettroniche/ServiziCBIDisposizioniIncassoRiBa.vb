' Builds and saves a RiBa collection batch as a fixed-width text file made of 120-character
' records. InizializzaDistinta checks and stores the creditor's data and empties the record
' buffer. Each AggiungiEffetto call checks one collection order and appends seven records (types
' 14, 20, 30, 40, 50, 51, 70) that share one progressive number, while updating the running count
' and total. Salva wraps the buffer in an "IB" header and an "EF" footer that carries those
' totals, then writes the file as ASCII. The nested Campo classes render single values to fixed
' widths, and each Record class joins its fields and fillers in the order declared.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Classe per la generazione di file RIBA ai sensi delle specifiche CBI (vedi file Specifiche_CBI_Riba_Ebill.pdf)
    ''' </summary>
    Public Class ServiziCBIDisposizioniIncassoRiBa

#Region "Proprietà e costanti"

        ''' <summary>
        ''' Optional batch number. It is used only to build the file name in Salva. When it is
        ''' given, it must be greater than zero.
        ''' </summary>
        Private _numeroDistinta As Integer? = Nothing
        ''' <summary>
        ''' Creditor SIA code. It is written to 5-character alphanumeric fields in the header, the
        ''' footer and record 14, so longer values are cut to 5 characters.
        ''' </summary>
        Private CodiceSiaAziendaCreditrice As String = Nothing
        ''' <summary>
        ''' ABI and CAB codes are validated to 1..99999 so that they fit the 5-digit numeric fields
        ''' of records 14 and the header.
        ''' </summary>
        Private _abiBancaAziendaCreditrice As Integer = 0
        Private _cabBancaAziendaCreditrice As Integer = 0
        ''' <summary>
        ''' Creditor account code. It is written to the 12-character Conto field of record 14 and
        ''' cut to that length if longer.
        ''' </summary>
        Private CodiceContoCorrenteAziendaCreditrice As String = Nothing
        ''' <summary>
        ''' Creditor name. It fills the 24-character first segment of record 20, the 20-character
        ''' name in record 51, and the header's NomeSupporto after the "RIBA " prefix.
        ''' </summary>
        Private _ragioneSocialeAziendaCreditrice As String = Nothing
        Private _indirizzoAziendaCreditrice As String = Nothing
        Private _capAziendaCreditrice As String = Nothing
        Private _comuneAziendaCreditrice As String = Nothing
        Private _partitaIvaAziendaCreditrice As String = Nothing
        ''' <summary>
        ''' Buffer of rendered records, in the order they were added. It stays Nothing until
        ''' InizializzaDistinta runs, so AggiungiEffetto and Salva both need that call first.
        ''' </summary>
        Private Records As IList(Of String) = Nothing
        ''' <summary>
        ''' Number of effects added. It is the progressive number shared by the seven records of the
        ''' current effect, and Salva writes it as the footer's count of dispositions.
        ''' </summary>
        Private ContatoreEffetti As Integer
        ''' <summary>
        ''' Sum of the accepted amounts in euros. Salva converts it to cents for the footer's
        ''' negative-amounts total.
        ''' </summary>
        Private TotaleEffetti As Decimal

#End Region

        ''' <summary>
        ''' Returns a run of n spaces. The record classes use it for their fixed filler positions.
        ''' </summary>
        Private Shared Function Filler(dimensione As Integer) As String
            Return Space(dimensione)
        End Function

        ''' <summary>
        ''' Starts a new batch. It rejects invalid input with ApplicationException before assigning
        ''' anything, so a failed call leaves the previous batch untouched. A successful call
        ''' replaces all creditor data and discards any records already added.
        ''' </summary>
        Public Sub InizializzaDistinta(numeroDistinta As Integer?, codSiaAziendaCreditrice As String, abiBancaAziendaCreditrice As Integer, cabBancaAziendaCreditrice As Integer, codContoCorrenteAziendaCreditrice As String, ragioneSocialeAziendaCreditrice As String, indirizzoAziendaCreditrice As String, capAziendaCreditrice As String, comuneAziendaCreditrice As String, partitaIvaAziendaCreditrice As String)
            ' A missing batch number is allowed. Zero or a negative number is rejected.
            If numeroDistinta.HasValue AndAlso numeroDistinta.Value <= 0 Then
                Throw New ApplicationException("Numero distinta non valido")
            End If
            If String.IsNullOrWhiteSpace(codSiaAziendaCreditrice) Then
                Throw New ApplicationException("Codice SIA azienda creditrice non specificato")
            End If
            ' Upper bound 99999 keeps the code within five digits. Zero and negatives are
            ' rejected.
            If abiBancaAziendaCreditrice <= 0 OrElse abiBancaAziendaCreditrice > 99999 Then
                Throw New ApplicationException("ABI banca azienda creditrice non valido")
            End If
            If cabBancaAziendaCreditrice <= 0 OrElse cabBancaAziendaCreditrice > 99999 Then
                Throw New ApplicationException("CAB banca azienda creditrice non valido")
            End If
            If String.IsNullOrWhiteSpace(codContoCorrenteAziendaCreditrice) Then
                Throw New ApplicationException("Codice conto corrente banca azienda creditrice non specificato")
            End If
            If String.IsNullOrWhiteSpace(ragioneSocialeAziendaCreditrice) Then
                Throw New ApplicationException("Ragione sociale azienda creditrice non specificata")
            End If
            If String.IsNullOrWhiteSpace(indirizzoAziendaCreditrice) Then
                Throw New ApplicationException("Indirizzo azienda creditrice non specificato")
            End If
            If String.IsNullOrWhiteSpace(capAziendaCreditrice) Then
                Throw New ApplicationException("CAP azienda creditrice non specificato")
            End If
            If String.IsNullOrWhiteSpace(comuneAziendaCreditrice) Then
                Throw New ApplicationException("Comune azienda creditrice non specificato")
            End If
            If String.IsNullOrWhiteSpace(partitaIvaAziendaCreditrice) Then
                Throw New ApplicationException("Partita IVA azienda creditrice non specificata")
            End If

            _numeroDistinta = numeroDistinta
            CodiceSiaAziendaCreditrice = codSiaAziendaCreditrice
            _abiBancaAziendaCreditrice = abiBancaAziendaCreditrice
            _cabBancaAziendaCreditrice = cabBancaAziendaCreditrice
            CodiceContoCorrenteAziendaCreditrice = codContoCorrenteAziendaCreditrice
            _ragioneSocialeAziendaCreditrice = ragioneSocialeAziendaCreditrice
            _indirizzoAziendaCreditrice = indirizzoAziendaCreditrice
            _capAziendaCreditrice = capAziendaCreditrice
            _comuneAziendaCreditrice = comuneAziendaCreditrice
            _partitaIvaAziendaCreditrice = partitaIvaAziendaCreditrice
            ' Resetting the buffer, the counter and the total here means each initialization
            ' begins an independent batch.
            Records = New List(Of String)()
            ContatoreEffetti = 0
            TotaleEffetti = 0D
        End Sub

        ''' <summary>
        ''' Validates one collection order, then appends its seven records to the buffer. All checks
        ''' run before the counter is incremented, so a rejected order changes neither the count,
        ''' the total nor the buffer.
        ''' </summary>
        Public Sub AggiungiEffetto(dataScadenza As DateTime, importo As Decimal, abiBancaDebitore As Integer, cabBancaDebitore As Integer, codGestionaleAnagraficaBpDebitore As String, debitoreIsIstitutoBancario As Boolean, codIsoDivisa As String, ragioneSocialeDebitore As String, partitaIvaOCodiceFiscaleDebitore As String, indirizzoDebitore As String, capDebitore As Integer, comuneESiglaProvinciaDebitore As String, bancaSportelloDomiciliataria As String, riferimentiAlDebito As String)
            Dim record14 As Record14
            Dim record20 As Record20
            Dim record30 As Record30
            Dim record40 As Record40
            Dim record50 As Record50
            Dim record51 As Record51
            Dim record70 As Record70

            ' DateTime.MinValue is treated as "no due date given". Any other date is accepted.
            If DateTime.Compare(dataScadenza, DateTime.MinValue) = 0 Then
                Throw New ApplicationException("Data scadenza non specificata")
            End If
            If importo <= 0D Then
                Throw New ApplicationException("Importi minori o uguali a zero non accettati")
            End If
            ' The largest accepted value, 99999999999.99, becomes 9999999999999 cents. That is 13
            ' digits, the width of record 14's Importo field.
            If importo > 99999999999.99D Then
                Throw New ApplicationException("Importi superiori a 99999999999.99 non accettati")
            End If
            ' Rejects more than two decimals. For example, 12.345 × 100 = 1234.5, whose floor is
            ' 1234, so the values differ and the amount is refused. 12.34 gives 1234 on both sides
            ' and passes.
            If importo * 100D <> Math.Floor(importo * 100D) Then
                Throw New ApplicationException("Importo eccedente i due decimali")
            End If
            If abiBancaDebitore <= 0 OrElse abiBancaDebitore > 99999 Then
                Throw New ApplicationException("ABI banca debitore non valido")
            End If
            If cabBancaDebitore <= 0 OrElse cabBancaDebitore > 99999 Then
                Throw New ApplicationException("CAB banca debitore non valido")
            End If
            If String.IsNullOrWhiteSpace(codGestionaleAnagraficaBpDebitore) Then
                Throw New ApplicationException("Codice anagrafica BP gestionale non specificato")
            End If
            If String.IsNullOrWhiteSpace(codIsoDivisa) Then
                Throw New ApplicationException("Codice divisa non specificato")
            End If
            ' Only euro is accepted, which matches the fixed currency flag "E" written in records
            ' 14, header and footer.
            If codIsoDivisa <> "EUR" Then
                Throw New ApplicationException("Divise diverse da 'EUR' non accettate")
            End If
            If String.IsNullOrWhiteSpace(ragioneSocialeDebitore) Then
                Throw New ApplicationException("Ragione sociale debitore non specificata")
            End If
            If String.IsNullOrWhiteSpace(partitaIvaOCodiceFiscaleDebitore) Then
                Throw New ApplicationException("Partita IVA o codice fiscale debitore non specificati")
            End If
            If String.IsNullOrWhiteSpace(indirizzoDebitore) Then
                Throw New ApplicationException("Indirizzo debitore non specificato")
            End If
            ' The postcode is numeric and must fit the 5-digit CapDebitore field of record 40.
            If capDebitore <= 0 OrElse capDebitore > 99999 Then
                Throw New ApplicationException("CAP debitore non valido")
            End If
            If String.IsNullOrWhiteSpace(comuneESiglaProvinciaDebitore) Then
                Throw New ApplicationException("Comune e sigla provincia debitore non specificati")
            End If
            If String.IsNullOrWhiteSpace(riferimentiAlDebito) Then
                Throw New ApplicationException("Riferimenti al debito non specificati")
            End If

            ' Incremented only after every check has passed. The first effect gets progressive
            ' number 1.
            ContatoreEffetti += 1

            record14 = New Record14()
            With record14
                .TipoRecord.Valore = "14"
                .NumeroProgressivo.Valore = ContatoreEffetti
                .DataPagamento.Valore = dataScadenza
                .Causale.Valore = 30000
                ' Amount in cents. For example, 1234.50 becomes 123450. The earlier two-decimal
                ' check makes this conversion exact.
                .Importo.Valore = Convert.ToInt64(importo * 100D)
                ' The total keeps euros. Salva multiplies it by 100 only once, on the sum.
                TotaleEffetti += importo
                .Segno.Valore = "-"
                .CodiceAbiAssuntrice.Valore = _abiBancaAziendaCreditrice
                .CabAssuntrice.Valore = _cabBancaAziendaCreditrice
                .Conto.Valore = CodiceContoCorrenteAziendaCreditrice
                .CodiceAbiDomiciliataria.Valore = abiBancaDebitore
                .CabDomiciliataria.Valore = cabBancaDebitore
                .CodiceAzienda.Valore = CodiceSiaAziendaCreditrice
                .TipoCodice.Valore = 4
                ' Bank debtors get "B". Otherwise the empty value is padded to a single space.
                If debitoreIsIstitutoBancario Then
                    .FlagTipoDebitore.Valore = "B"
                Else
                    .FlagTipoDebitore.Valore = String.Empty
                End If
                .CodiceClienteDebitore.Valore = codGestionaleAnagraficaBpDebitore
                .CodiceDivisa.Valore = "E"
            End With
            ' Each record is rendered to a string right away. Later changes to the Record object
            ' would not reach the buffer.
            Records.Add(record14.GetRecord())

            record20 = New Record20()
            With record20
                .TipoRecord.Valore = "20"
                .NumeroProgressivo.Valore = ContatoreEffetti
                .DescrizioneCreditorePrimoSegmento.Valore = _ragioneSocialeAziendaCreditrice
                ' The degree sign is replaced because the file is written with ASCII encoding,
                ' where a non-ASCII character would be written as "?".
                .DescrizioneCreditoreSecondoSegmento.Valore = _indirizzoAziendaCreditrice.Replace("°", ".")
                .DescrizioneCreditoreTerzoSegmento.Valore = _capAziendaCreditrice
                .DescrizioneCreditoreQuartoSegmento.Valore = _comuneAziendaCreditrice
            End With
            Records.Add(record20.GetRecord())

            record30 = New Record30()
            With record30
                .TipoRecord.Valore = "30"
                .NumeroProgressivo.Valore = ContatoreEffetti
                ' The debtor name is cut to 60 characters and the tax code to 16 by the
                ' alphanumeric field widths.
                .DescrizioneDebitore.Valore = ragioneSocialeDebitore
                .CodificaFiscale.Valore = partitaIvaOCodiceFiscaleDebitore
            End With
            Records.Add(record30.GetRecord())

            record40 = New Record40()
            With record40
                .TipoRecord.Valore = "40"
                .NumeroProgressivo.Valore = ContatoreEffetti
                .IndirizzoDebitore.Valore = indirizzoDebitore
                .CapDebitore.Valore = capDebitore
                .ComuneESiglaProvinciaDebitore.Valore = comuneESiglaProvinciaDebitore
                ' A Nothing branch description becomes an empty string. CampoTipoAN calls PadRight
                ' on Valore, which would throw on Nothing. This is the only optional text
                ' parameter.
                .BancaSportelloDomiciliataria.Valore = If(bancaSportelloDomiciliataria, String.Empty)
            End With
            Records.Add(record40.GetRecord())

            record50 = New Record50()
            With record50
                .TipoRecord.Valore = "50"
                .NumeroProgressivo.Valore = ContatoreEffetti
                .RiferimentiAlDebito.Valore = riferimentiAlDebito
                .CodificaFiscaleDelCreditore.Valore = _partitaIvaAziendaCreditrice
            End With
            Records.Add(record50.GetRecord())

            record51 = New Record51()
            With record51
                .TipoRecord.Valore = "51"
                .NumeroProgressivo.Valore = ContatoreEffetti
                ' The receipt number equals the progressive number, so receipts run 1, 2, 3…
                ' within the batch.
                .NumeroRicevuta.Valore = ContatoreEffetti
                .DenominazioneCreditore.Valore = _ragioneSocialeAziendaCreditrice
            End With
            Records.Add(record51.GetRecord())

            ' Only the type and progressive number are set. The remaining fields are left unset
            ' and are rendered as spaces.
            record70 = New Record70()
            With record70
                .TipoRecord.Valore = "70"
                .NumeroProgressivo.Valore = ContatoreEffetti
            End With
            Records.Add(record70.GetRecord())
        End Sub

        ''' <summary>
        ''' Writes the whole batch to outputPath. The file name is built from the batch number and
        ''' the creation time. The call needs InizializzaDistinta to have run, because it reads
        ''' Records.Count.
        ''' </summary>
        Public Sub Salva(outputPath As String, sovrascriviFileEsistente As Boolean)
            ' Read once, so the header, the footer and the file name all carry the same timestamp.
            Dim dataCreazione As DateTime = DateTime.Now

            Dim testata As New RecordTestata()
            With testata
                .TipoRecord.Valore = "IB"
                .Mittente.Valore = CodiceSiaAziendaCreditrice
                ' The receiving bank is identified by the creditor's ABI code, written as a
                ' 5-digit numeric field.
                .Ricevente.Valore = _abiBancaAziendaCreditrice
                .DataCreazione.Valore = dataCreazione
                ' With the 20-character width, the "RIBA " prefix leaves room for only the first
                ' 15 characters of the creditor name.
                .NomeSupporto.Valore = "RIBA " & _ragioneSocialeAziendaCreditrice
                .CodiceDivisa.Valore = "E"
            End With

            Dim coda As New RecordCoda()
            With coda
                .TipoRecord.Valore = "EF"
                ' The footer repeats the header's identifying fields, so the two always match.
                .Mittente.Valore = testata.Mittente.Valore
                .Ricevente.Valore = testata.Ricevente.Valore
                .DataCreazione.Valore = testata.DataCreazione.Valore
                .NomeSupporto.Valore = testata.NomeSupporto.Valore
                .NumeroDisposizioni.Valore = ContatoreEffetti
                ' Total in cents. For example, two effects of 100.00 and 50.25 give 150.25, which
                ' is written as 15025.
                .TotImportiNegativi.Valore = Convert.ToInt64(TotaleEffetti * 100D)
                .TotImportiPositivi.Valore = 0
                ' Counts every line in the file: seven per effect plus the header and the footer.
                ' For example, 3 effects give 21 + 2 = 23. With no effects the result is 2.
                .NumeroRecord.Valore = Records.Count + 2
                .CodiceDivisa.Valore = testata.CodiceDivisa.Valore
            End With

            ' Header, buffered records and footer are joined with CR LF, and a final CR LF ends
            ' the last line.
            Dim contenuto As String = testata.GetRecord() & vbCrLf & String.Join(vbCrLf, Records) & vbCrLf & coda.GetRecord() & vbCrLf

            Dim nomeFile As String = "DistintaRiBa"
            If _numeroDistinta.HasValue Then
                nomeFile = nomeFile & "_" & CStr(_numeroDistinta.Value)
            End If
            ' The invariant culture pins the digits of the time stamp. For example, batch 12 gives
            ' "DistintaRiBa_12_" followed by the two-digit year, month and day, "_", the hour and
            ' minute, and ".rib".
            nomeFile &= String.Format("_{0}.rib", dataCreazione.ToString("yyMMdd_HHmm", CultureInfo.InvariantCulture))

            ' The folder is checked only after the content is built. A missing folder raises
            ' ApplicationException, and nothing is written.
            If Not Directory.Exists(outputPath) Then
                Throw New ApplicationException("Cartella di output inesistente")
            End If

            nomeFile = Path.Combine(outputPath, nomeFile)
            ' An existing file is overwritten only when the caller asks for it. Otherwise the call
            ' fails with the full path in the message.
            If File.Exists(nomeFile) AndAlso Not sovrascriviFileEsistente Then
                Throw New ApplicationException("Il file " & nomeFile & " esiste già. Impossibile continuare.")
            End If

            ' ASCII encoding turns any character outside that range into "?". That matters for
            ' accented letters in names and addresses.
            File.WriteAllText(nomeFile, contenuto, Encoding.ASCII)
        End Sub

        ''' <summary>
        ''' Alphanumeric field of fixed width. Valore starts as an empty string, so an unset field
        ''' is rendered as spaces.
        ''' </summary>
        Private Class CampoTipoAN
            Private DimensioneCampo As Integer
            Public Valore As String = String.Empty

            Public Sub New(dimensione As Integer)
                DimensioneCampo = dimensione
            End Sub

            Public ReadOnly Property ValoreFormattato As String
                Get
                    ' Pads on the right, then cuts to the width. With width 5, "AB" becomes "AB
                    ' " and "ABCDEFG" becomes "ABCDE". A Nothing Valore would throw here.
                    Return Valore.PadRight(DimensioneCampo).Substring(0, DimensioneCampo)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Date field that always renders exactly six characters.
        ''' </summary>
        Private Class CampoTipoD
            Public Valore As DateTime? = Nothing

            Public ReadOnly Property ValoreFormattato As String
                Get
                    Dim risultato As String
                    If Valore.HasValue Then
                        ' Day, month and two-digit year. The invariant culture keeps the digits
                        ' independent of the machine's settings.
                        risultato = Valore.Value.ToString("ddMMyy", CultureInfo.InvariantCulture)
                    Else
                        risultato = Space(6)
                    End If
                    Return risultato
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Numeric field of declared length. An unset value is rendered as spaces of that length.
        ''' </summary>
        Private Class CampoTipoN
            Private LunghezzaCampo As Integer
            Public Valore As Long? = Nothing

            Public Sub New(lunghezza As Integer)
                LunghezzaCampo = lunghezza
            End Sub

            Public ReadOnly Property ValoreFormattato As String
                Get
                    Dim risultato As String
                    If Valore.HasValue Then
                        ' Formatting to the field length is delegated to
                        ' NumberUtils.GetFormattedLong, with the declared length passed along.
                        risultato = AppFX.Utils.NumberUtils.GetFormattedLong(Valore.Value, False, LunghezzaCampo)
                    Else
                        ' Unset numeric fields, such as those in record 51 and 70 that
                        ' AggiungiEffetto never fills, become blanks.
                        risultato = Space(LunghezzaCampo)
                    End If
                    Return risultato
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Header record ("IB"). The declared widths add up to 120 characters. TipoFlusso,
        ''' QualificatoreFlusso, SoggettoVeicolatore and the other fields that Salva does not set
        ''' are rendered as spaces.
        ''' </summary>
        Private Class RecordTestata
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public Mittente As New CampoTipoAN(5)
            Public Ricevente As New CampoTipoN(5)
            Public DataCreazione As New CampoTipoD()
            Public NomeSupporto As New CampoTipoAN(20)
            Public CampoADisposizione As New CampoTipoAN(6)
            Private ReadOnly FillerPos46 As String = Filler(59)
            Public TipoFlusso As New CampoTipoAN(1)
            Public QualificatoreFlusso As New CampoTipoAN(1)
            Public SoggettoVeicolatore As New CampoTipoAN(5)
            Private ReadOnly FillerPos112 As String = Filler(2)
            Public CodiceDivisa As New CampoTipoAN(1)
            Private ReadOnly FillerPos115 As String = Filler(1)
            Public CampoNonDisponibile As New CampoTipoAN(5)

            ''' <summary>
            ''' The concatenation order is the position order in the record. Moving a line would
            ''' shift every later field.
            ''' </summary>
            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    Mittente.ValoreFormattato &
                    Ricevente.ValoreFormattato &
                    DataCreazione.ValoreFormattato &
                    NomeSupporto.ValoreFormattato &
                    CampoADisposizione.ValoreFormattato &
                    FillerPos46 &
                    TipoFlusso.ValoreFormattato &
                    QualificatoreFlusso.ValoreFormattato &
                    SoggettoVeicolatore.ValoreFormattato &
                    FillerPos112 &
                    CodiceDivisa.ValoreFormattato &
                    FillerPos115 &
                    CampoNonDisponibile.ValoreFormattato
            End Function
        End Class

        ''' <summary>
        ''' Footer record ("EF"). Its first six fields mirror the header. It then carries the count
        ''' of dispositions, the negative and positive totals and the line count, and its widths
        ''' also add up to 120.
        ''' </summary>
        Private Class RecordCoda
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public Mittente As New CampoTipoAN(5)
            Public Ricevente As New CampoTipoN(5)
            Public DataCreazione As New CampoTipoD()
            Public NomeSupporto As New CampoTipoAN(20)
            Public CampoADisposizione As New CampoTipoAN(6)
            Public NumeroDisposizioni As New CampoTipoN(7)
            Public TotImportiNegativi As New CampoTipoN(15)
            Public TotImportiPositivi As New CampoTipoN(15)
            Public NumeroRecord As New CampoTipoN(7)
            Private ReadOnly FillerPos90 As String = Filler(24)
            Public CodiceDivisa As New CampoTipoAN(1)
            Public CampoNonDisponibile As New CampoTipoAN(6)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    Mittente.ValoreFormattato &
                    Ricevente.ValoreFormattato &
                    DataCreazione.ValoreFormattato &
                    NomeSupporto.ValoreFormattato &
                    CampoADisposizione.ValoreFormattato &
                    NumeroDisposizioni.ValoreFormattato &
                    TotImportiNegativi.ValoreFormattato &
                    TotImportiPositivi.ValoreFormattato &
                    NumeroRecord.ValoreFormattato &
                    FillerPos90 &
                    CodiceDivisa.ValoreFormattato &
                    CampoNonDisponibile.ValoreFormattato
            End Function
        End Class

        ''' <summary>
        ''' Record 14 carries the due date, the amount in cents, the creditor's and debtor's bank
        ''' codes, the SIA code and the debtor's code. FillerPos11, FillerPos80 and FillerPos115 sit
        ''' at the positions their names give, and the total width is 120.
        ''' </summary>
        Private Class Record14
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Private ReadOnly FillerPos11 As String = Filler(12)
            Public DataPagamento As New CampoTipoD()
            Public Causale As New CampoTipoN(5)
            Public Importo As New CampoTipoN(13)
            Public Segno As New CampoTipoAN(1)
            Public CodiceAbiAssuntrice As New CampoTipoN(5)
            Public CabAssuntrice As New CampoTipoN(5)
            Public Conto As New CampoTipoAN(12)
            Public CodiceAbiDomiciliataria As New CampoTipoN(5)
            Public CabDomiciliataria As New CampoTipoN(5)
            Private ReadOnly FillerPos80 As String = Filler(12)
            Public CodiceAzienda As New CampoTipoAN(5)
            Public TipoCodice As New CampoTipoN(1)
            Public CodiceClienteDebitore As New CampoTipoAN(16)
            Public FlagTipoDebitore As New CampoTipoAN(1)
            Private ReadOnly FillerPos115 As String = Filler(5)
            Public CodiceDivisa As New CampoTipoAN(1)

            ''' <summary>
            ''' The order of the fields and fillers fixes the positions. For example, the amount
            ''' occupies characters 34 to 46, right after the 5-character Causale.
            ''' </summary>
            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    FillerPos11 &
                    DataPagamento.ValoreFormattato &
                    Causale.ValoreFormattato &
                    Importo.ValoreFormattato &
                    Segno.ValoreFormattato &
                    CodiceAbiAssuntrice.ValoreFormattato &
                    CabAssuntrice.ValoreFormattato &
                    Conto.ValoreFormattato &
                    CodiceAbiDomiciliataria.ValoreFormattato &
                    CabDomiciliataria.ValoreFormattato &
                    FillerPos80 &
                    CodiceAzienda.ValoreFormattato &
                    TipoCodice.ValoreFormattato &
                    CodiceClienteDebitore.ValoreFormattato &
                    FlagTipoDebitore.ValoreFormattato &
                    FillerPos115 &
                    CodiceDivisa.ValoreFormattato
            End Function
        End Class

        ''' <summary>
        ''' Record 20 holds the creditor's name, address, postcode and town in four 24-character
        ''' segments. Each longer value is cut, not wrapped into the next segment.
        ''' </summary>
        Private Class Record20
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Public DescrizioneCreditorePrimoSegmento As New CampoTipoAN(24)
            Public DescrizioneCreditoreSecondoSegmento As New CampoTipoAN(24)
            Public DescrizioneCreditoreTerzoSegmento As New CampoTipoAN(24)
            Public DescrizioneCreditoreQuartoSegmento As New CampoTipoAN(24)
            Private ReadOnly FillerPos107 As String = Filler(14)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    DescrizioneCreditorePrimoSegmento.ValoreFormattato &
                    DescrizioneCreditoreSecondoSegmento.ValoreFormattato &
                    DescrizioneCreditoreTerzoSegmento.ValoreFormattato &
                    DescrizioneCreditoreQuartoSegmento.ValoreFormattato &
                    FillerPos107
            End Function
        End Class

        ''' <summary>
        ''' Record 30 holds the debtor's name (60 characters) and tax code (16 characters), followed
        ''' by 34 characters of filler to reach 120.
        ''' </summary>
        Private Class Record30
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Public DescrizioneDebitore As New CampoTipoAN(60)
            Public CodificaFiscale As New CampoTipoAN(16)
            Private ReadOnly FillerPos87 As String = Filler(34)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    DescrizioneDebitore.ValoreFormattato &
                    CodificaFiscale.ValoreFormattato &
                    FillerPos87
            End Function
        End Class

        ''' <summary>
        ''' Record 40 holds the debtor's address, postcode, town with province and domiciliary bank.
        ''' It has no trailing filler because its fields already fill 120 characters.
        ''' </summary>
        Private Class Record40
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Public IndirizzoDebitore As New CampoTipoAN(30)
            Public CapDebitore As New CampoTipoN(5)
            Public ComuneESiglaProvinciaDebitore As New CampoTipoAN(25)
            Public BancaSportelloDomiciliataria As New CampoTipoAN(50)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    IndirizzoDebitore.ValoreFormattato &
                    CapDebitore.ValoreFormattato &
                    ComuneESiglaProvinciaDebitore.ValoreFormattato &
                    BancaSportelloDomiciliataria.ValoreFormattato
            End Function
        End Class

        ''' <summary>
        ''' Record 50 holds the debt references (80 characters) and the creditor's tax code (16
        ''' characters). Fillers of 10 and 4 characters surround the tax code.
        ''' </summary>
        Private Class Record50
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Public RiferimentiAlDebito As New CampoTipoAN(80)
            Private ReadOnly FillerPos91 As String = Filler(10)
            Public CodificaFiscaleDelCreditore As New CampoTipoAN(16)
            Private ReadOnly FillerPos117 As String = Filler(4)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    RiferimentiAlDebito.ValoreFormattato &
                    FillerPos91 &
                    CodificaFiscaleDelCreditore.ValoreFormattato &
                    FillerPos117
            End Function
        End Class

        ''' <summary>
        ''' Record 51 holds the receipt number and the creditor name cut to 20 characters.
        ''' Provincia, NumeroAutorizzazione and DataAutorizzazione are never set by AggiungiEffetto,
        ''' so they are rendered as spaces.
        ''' </summary>
        Private Class Record51
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Public NumeroRicevuta As New CampoTipoN(10)
            Public DenominazioneCreditore As New CampoTipoAN(20)
            Public Provincia As New CampoTipoAN(15)
            Public NumeroAutorizzazione As New CampoTipoN(10)
            Public DataAutorizzazione As New CampoTipoD()
            Private ReadOnly FillerPos72 As String = Filler(49)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    NumeroRicevuta.ValoreFormattato &
                    DenominazioneCreditore.ValoreFormattato &
                    Provincia.ValoreFormattato &
                    NumeroAutorizzazione.ValoreFormattato &
                    DataAutorizzazione.ValoreFormattato &
                    FillerPos72
            End Function
        End Class

        ''' <summary>
        ''' Record 70 closes each effect. Only the type and the progressive number are filled. The
        ''' circuit indicators, the three one-digit flags and the control keys are rendered as
        ''' spaces.
        ''' </summary>
        Private Class Record70
            Private ReadOnly FillerPos1 As String = Filler(1)
            Public TipoRecord As New CampoTipoAN(2)
            Public NumeroProgressivo As New CampoTipoN(7)
            Private ReadOnly FillerPos11 As String = Filler(78)
            Public IndicatoriDiCircuito As New CampoTipoAN(12)
            Public TipoDocumentoPerDebitore As New CampoTipoN(1)
            Public FlagRichiestaEsito As New CampoTipoN(1)
            Public FlagStampaAvviso As New CampoTipoN(1)
            Public ChiaviDiControllo As New CampoTipoAN(17)

            Public Function GetRecord() As String
                Return String.Empty & FillerPos1 &
                    TipoRecord.ValoreFormattato &
                    NumeroProgressivo.ValoreFormattato &
                    FillerPos11 &
                    IndicatoriDiCircuito.ValoreFormattato &
                    TipoDocumentoPerDebitore.ValoreFormattato &
                    FlagRichiestaEsito.ValoreFormattato &
                    FlagStampaAvviso.ValoreFormattato &
                    ChiaviDiControllo.ValoreFormattato
            End Function
        End Class

    End Class

End Namespace
