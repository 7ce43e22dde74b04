Imports System.ComponentModel.DataAnnotations

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Servizio per la creazione di files per il pagamento telematico mediante modello F24
    ''' </summary>
    Public Class ServiziF24Telematico

#Region "Classi pubbliche per l'utilizzo del servizio"

        ''' <summary>
        ''' Classe che rappresenta il flusso del singolo file
        ''' </summary>
        Public Class FlussoF24

            ''' <summary>
            ''' Record di testa del file
            ''' </summary>
            Friend Property RecordTesta As Tracciati.Record_F4_Testa

            ''' <summary>
            ''' Deleghe
            ''' </summary>
            Private Property Deleghe As IList(Of DelegaF24)

            ''' <summary>
            ''' Record di coda del file
            ''' </summary>
            Private Property RecordCoda As Tracciati.Record_EF_Coda

            ''' <summary>
            ''' The list starts empty. A flusso written with no deleghe has just the header and the
            ''' trailer, with zero dispositions and a record count of "0000002".
            ''' </summary>
            Sub New()
                Deleghe = New List(Of DelegaF24)
            End Sub

            ''' <summary>
            ''' Compila la testa del file
            ''' </summary>
            ''' <param name="mittente">Identificativo del mittente del flusso. Il campo deve essere allineato a sinistra con spazi a destra.
            ''' Per i contribuenti che si avvalgono della delega, ai sensi di quanto previsto all’art. 37, comma 2, del DL 248 del 31 /12/2007. Estremi normativi:
            ''' Il codice presente in Delega</param>
            ''' <param name="ricevente">Identificativo del ricevente del flusso. Il campo deve essere allineato a sinistra con spazi a destra.
            ''' Codice presente in Delega. Per la sede centrale riservata alla banca convenzionata: 'AE' + spazi</param>
            ''' <param name="dataCreazione">Data di creazione del supporto nel formato GGMMAA.</param>
            ''' <param name="nomeSupporto">Nome symbolic file</param>
            ''' <param name="riferimentiMittente">Identificativo utile al mittente. Il campo deve essere allineato a sinistra con spazi a destra.
            ''' DEVE essere corrispondente <b>con l’identificativo contenuto nella cinquina del nome Supporto.</b></param>
            ''' <param name="soggettoVeicolatore">Identificativo del soggetto intermediario veicolatore. Il campo deve essere allineato a sinistra con spazi a destra.
            ''' Nel caso di presentazione diretta, il soggetto veicolatore corrisponde al mittente a meno che, quest'ultimo, non decida di avvalersi di un proprio intermediario veicolatore come
            ''' ad esempio il Service Bureau.</param>
            Sub SetRecordTesta(ByVal mittente As String, ByVal ricevente As String, ByVal dataCreazione As Date, ByVal nomeSupporto As String, ByVal riferimentiMittente As String, soggettoVeicolatore As String)

                Dim recTesta As New Tracciati.Record_F4_Testa

                recTesta.Filler1 = " "
                recTesta.TipoRecord = "F4"
                ' PadRight only pads, so a longer value is kept whole and rejected by Valida
                ' through MaxLength. A Nothing argument throws NullReferenceException at ToUpper.
                recTesta.Mittente = mittente.ToUpper.PadRight(5)
                recTesta.Ricevente = ricevente.ToUpper.PadRight(5)
                ' The header takes a two-digit year. The trailer copies this creation date, while
                ' records 10 and 20 use yyyyMMdd.
                recTesta.DataCreazione = dataCreazione.ToString("ddMMyy")
                recTesta.NomeSupporto = nomeSupporto.ToUpper.PadRight(20)
                recTesta.RiferimentiMittente = riferimentiMittente.ToUpper.PadRight(6)
                recTesta.Filler2 = Space(59)
                recTesta.TipoFlusso = "2"
                recTesta.QualificatoreFlusso = "$"
                recTesta.SoggettoVeicolatore = soggettoVeicolatore.ToUpper.PadRight(5)
                recTesta.Filler3 = "  "
                recTesta.CodiceDivisa = "E"
                recTesta.Filler4 = " "
                recTesta.CampoNonDisponibile = Space(5)

                recTesta.Valida()

                Me.RecordTesta = recTesta
            End Sub

            ''' <summary>
            ''' Istanzia una nuova delega f24.
            ''' Il progressivo delega f24 viene automaticamente assegnato.
            ''' </summary>
            Function IstanziaNuovaDelega() As DelegaF24

                ' The number is the count of deleghe already added plus one, so the first delega
                ' gets 1. The new delega is not added here. Each instance must be passed to
                ' AddDelega before the next is created, or two deleghe share the same progressivo.
                Return New DelegaF24 With {.Progressivo = Deleghe.Count + 1, _
                                           .Flusso = Me}

            End Function

            ''' <summary>
            ''' Aggiunge una delega al flusso
            ''' </summary>
            Sub AddDelega(ByVal delega As DelegaF24)
                ' There is no check on the delega or its Flusso. Adding the same instance twice
                ' writes its records twice and counts them twice in the trailer.
                Deleghe.Add(delega)
            End Sub

            Private Sub SetRecordCoda()

                Dim recCoda As New Tracciati.Record_EF_Coda

                recCoda.Filler1 = " "
                recCoda.TipoRecord = "EF"
                recCoda.Mittente = Me.RecordTesta.Mittente
                recCoda.Ricevente = Me.RecordTesta.Ricevente
                recCoda.DataCreazione = Me.RecordTesta.DataCreazione
                recCoda.NomeSupporto = Me.RecordTesta.NomeSupporto
                recCoda.RiferimentiMittente = Me.RecordTesta.RiferimentiMittente
                ' Seven digits, for example "0000003" for three deleghe. The trailer field has no
                ' MaxLength.
                recCoda.NumeroDisposizioni = Me.Deleghe.Count.ToString("0000000")
                ' The signed final balances of all deleghe are added as decimals and rounded once.
                ' Example: balances of 100.00 and 25.50 give "000000000012550".
                recCoda.TotImportiPositivi = F24Helper.DecimalToString(Deleghe.Sum(Function(d) d.Record_50_01_Pagamento.SaldoFinaleDelegaF24_Dec), 15)
                ' Negative totals are written as fifteen zeros whatever the deleghe hold.
                recCoda.TotImportiNegativi = StrDup(15, "0")
                ' The record count adds the header and the trailer to the records of each delega.
                ' Example: one delega with 3 erari and no 50_03 counts 8, and another with 1
                ' erario and a 50_03 counts 7, so the field reads "0000017".
                recCoda.NumeroRecord = F24Helper.IntegerToString(Deleghe.Sum(Function(d) d.ConteggioRecord) + 2, 7)
                recCoda.Filler2 = Space(24)
                recCoda.CodiceDivisa = Me.RecordTesta.CodiceDivisa
                recCoda.CampoNonDisponibile = Space(6)

                recCoda.Valida()

                Me.RecordCoda = recCoda

            End Sub

            ''' <summary>
            ''' The header, the trailer, and records 10, 20, 40_02, 50_01 and 50_02 of every delega
            ''' must all be set; a missing one throws NullReferenceException. Every line, the
            ''' trailer included, ends with Environment.NewLine, which is CR LF on Windows.
            ''' </summary>
            Private Function AsStringa() As String

                Dim tracciato As String = Me.RecordTesta.AsStringa & Environment.NewLine

                For Each d As DelegaF24 In Me.Deleghe

                    tracciato &= d.Record_10_DatiContribuente.AsStringa & Environment.NewLine
                    tracciato &= d.Record_20_DomicilioFiscale_AltriDati.AsStringa & Environment.NewLine

                    For Each e As Tracciati.Record_40_01_SezioneErario In d.Erari
                        tracciato &= e.AsStringa & Environment.NewLine
                    Next

                    tracciato &= d.Record_40_02_SaldoSezioneErario.AsStringa & Environment.NewLine
                    tracciato &= d.Record_50_01_Pagamento.AsStringa & Environment.NewLine
                    tracciato &= d.Record_50_02_InvioAttestazionePagamento.AsStringa() & Environment.NewLine
                    ' Record 50_03 is optional and is written only when
                    ' SetInformazioniAggiuntiveDestinatarioStampa was called. ConteggioRecord
                    ' tests the same property, so the two checks must stay in step.
                    If Not d.Record_50_03_InformazioniAggiuntive_DestinatarioStampa Is Nothing Then
                        tracciato &= d.Record_50_03_InformazioniAggiuntive_DestinatarioStampa.AsStringa() & Environment.NewLine
                    End If
                Next

                tracciato &= Me.RecordCoda.AsStringa & Environment.NewLine

                Return tracciato

            End Function

            ''' <summary>
            ''' Salva il file in formato testo
            ''' </summary>
            ''' <param name="nomeFile">Il nome completo del file</param>
            Sub ScriviFile(ByVal nomeFile As String)

                ' Each 40_02 balance record is rebuilt here from the erari present at write time,
                ' and the balance and credit total of record 50_01 are refreshed from it, so
                ' SetPagamento must have run for every delega.
                For Each d As DelegaF24 In Me.Deleghe
                    d.SetSaldoErario()
                    d.CopiaSaldiInPagamento(d.Record_50_01_Pagamento)
                    d.Record_50_01_Pagamento.Valida()
                Next

                ' The trailer is built after the payment records are refreshed, so SetRecordTesta
                ' must have run. Because this runs on every call, writing again after adding
                ' deleghe refreshes the counts and totals.
                Me.SetRecordCoda()

                Dim tracciato As String = Me.AsStringa

                ' Encoding.ASCII writes one byte a character, '?' for any character outside ASCII
                ' such as an accented letter, so every line stays 120 bytes. An existing file is
                ' overwritten.
                System.IO.File.WriteAllText(nomeFile, tracciato, System.Text.Encoding.ASCII)

            End Sub

        End Class

        ''' <summary>
        ''' Classe che rappresenta la singola delega all'interno del flusso
        ''' </summary>
        Public Class DelegaF24

            ''' <summary>
            ''' Progressivo della delega f24 all'interno del file.
            ''' Valore attribuito automaticamente in base al numero delle deleghe
            ''' </summary>
            Friend Property Progressivo As Integer

            ''' <summary>
            ''' Flusso in cui è contenuta la delega
            ''' </summary>
            Friend Property Flusso As FlussoF24

            ''' <summary>
            ''' Record dati contribuente
            ''' </summary>
            Friend Property Record_10_DatiContribuente As Tracciati.Record_10_DatiContribuente

            ''' <summary>
            ''' Record domicilio fisicale e dati pagamento
            ''' </summary>
            Friend Property Record_20_DomicilioFiscale_AltriDati As Tracciati.Record_20_DomicilioFiscale_AltriDati

            ''' <summary>
            ''' Record per la sezione erario
            ''' </summary>
            Friend Property Erari As IList(Of Tracciati.Record_40_01_SezioneErario)

            ''' <summary>
            ''' Record delle saldo sez.erario
            ''' </summary>
            Friend Property Record_40_02_SaldoSezioneErario As Tracciati.Record_40_02_SaldoSezioneErario

            ''' <summary>
            ''' Record di pagamento
            ''' </summary>
            Friend Property Record_50_01_Pagamento As Tracciati.Record_50_01_Pagamento

            ''' <summary>
            ''' Record di gestione invio attestazione di pagamento
            ''' </summary>
            Friend Property Record_50_02_InvioAttestazionePagamento As Tracciati.Record_50_02_InvioAttestazionePagamento

            ''' <summary>
            ''' Record di informazioni aggiuntive per il destinatario della stampa
            ''' </summary>
            Friend Property Record_50_03_InformazioniAggiuntive_DestinatarioStampa As Tracciati.Record_50_03_InformazioniAggiuntiveDestinatarioStampa

            Friend Sub New()
                Erari = New List(Of Tracciati.Record_40_01_SezioneErario)
            End Sub

            Friend ReadOnly Property ConteggioRecord As Integer
                Get

                    ' The five fixed records are 10, 20, 40_02, 50_01 and 50_02, the ones
                    ' AsStringa writes for every delega. Each erario adds one, and record 50_03
                    ' adds one when set. This count must follow the same rules as AsStringa, or
                    ' the trailer's NumeroRecord no longer matches the lines in the file.
                    Dim totRecord As Integer = 5 'Al minimo si hano 5 records per una delega
                    totRecord += Me.Erari.Count
                    If Not Me.Record_50_03_InformazioniAggiuntive_DestinatarioStampa Is Nothing Then
                        totRecord += 1
                    End If

                    Return totRecord
                End Get
            End Property

            ''' <summary>
            ''' Imposta i dati del contribuente
            ''' </summary>
            ''' <param name="codiceFiscaleOPartitaIVA">Codice fiscale o partita iva.
            ''' 
            ''' Il codice fiscale non deve avere spazi nelle prime 11 posizioni. La mancanza della partita iva è segnalata con undici asterischi ("").
            ''' </param>
            ''' <param name="ragioneSociale">Compilare: la ragione sociale oppure cognome e nome</param>
            ''' <param name="cognome">Compilare: la ragione sociale oppure cognome e nome</param>
            ''' <param name="nome">Compilare: la ragione sociale oppure cognome e nome</param>
            ''' <param name="sesso">Valorizzare con "M" se il contribuente è maschio, con "F" se femmina.
            ''' Il contribuente va comunque codificato nel Record2-sezione1 con il campo "Valorizzare con "M" se il contribuente è maschio, con "F" se femmina".</param>
            ''' <param name="comuneNascita">Comune di nascita del contribuente</param>
            ''' <param name="provinciaNascita">Provincia di nascita, utilizzare le sigle delle province come intestazione delle autovetture.</param>
            ''' <param name="dataNascita">Data di nascita</param>
            ''' <param name="protocolloUnivoco">Numero progressivo, incrementato quando il contribuente presenta più deleghe.
            ''' Per ogni contribuente, il protocollo identificativo della delega deve rimanere lo stesso anche in presenza di più
            ''' pagamenti effettuati con deleghe diverse. Lo stesso numero deve essere riportato per eseguire eventuali
            ''' stornI. Il protocollo identificativo della delega deve essere lo stesso per il modello F24 predisposto per il versamento a saldo della precedente manovra e per quello predisposto per il versamento in acconto della
            ''' manovra corrente</param>
            Sub SetDatiContribuente(ByVal codiceFiscaleOPartitaIVA As String, _
                                    ByVal ragioneSociale As String, _
                                    ByVal cognome As String, _
                                    ByVal nome As String, _
                                    ByVal sesso As String, _
                                    ByVal comuneNascita As String, _
                                    ByVal provinciaNascita As String, _
                                    ByVal dataNascita As Date?, _
                                    ByVal protocolloUnivoco As Integer)

                Dim rec As New Tracciati.Record_10_DatiContribuente

                rec.Filler1 = " "
                rec.TipoRecord = "10"

                'Assegno il progressivo automaticamente
                rec.ProgressivoDelegaF24 = F24Helper.IntegerToString(Me.Progressivo, 7)

                ' An 11-character partita IVA is padded with five trailing spaces to fill the
                ' 16-character field.
                rec.CodiceFiscale = codiceFiscaleOPartitaIVA.ToUpper().PadRight(16)

                'Controllo la ragione sociale
                If Not String.IsNullOrWhiteSpace(ragioneSociale) And (Not String.IsNullOrWhiteSpace(cognome) Or Not String.IsNullOrWhiteSpace(nome)) Then
                    Throw New ValidationException("Compilare ragione sociale o cognome/nome")
                End If
                If String.IsNullOrWhiteSpace(ragioneSociale) Then
                    ' Cognome_RagioneSociale and Nome_RagioneSociale carry no MaxLength attribute,
                    ' so these checks are the only length limit on them. The limits equal the
                    ' field widths, 24 and 20.
                    If cognome.Length > 24 Then
                        Throw New ValidationException($"La lunghezza massima del cognome è di {24} caratteri.")
                    End If
                    If nome.Length > 20 Then
                        Throw New ValidationException($"La lunghezza massima del nome è di {20} caratteri.")
                    End If
                    rec.Cognome_RagioneSociale = cognome.ToUpper().PadRight(24)
                    rec.Nome_RagioneSociale = nome.ToUpper().PadRight(20)
                Else
                    ' 44 is the two name fields together, 24 for Cognome and 20 for Nome. A
                    ' company name is padded to 44 and split. For a 30-character name, characters
                    ' 1 to 24 fill the first field, and characters 25 to 30 plus 14 spaces fill
                    ' the second.
                    Dim len As Integer = 44
                    If ragioneSociale.Length > len Then
                        Throw New ValidationException($"La lunghezza massima della ragione sociale è di {len} caratteri.")
                    End If
                    Dim ragione As String = ragioneSociale.ToUpper().PadRight(len)
                    rec.Cognome_RagioneSociale = ragione.Substring(0, 24)
                    rec.Nome_RagioneSociale = ragione.Substring(24)
                End If

                ' An empty sex code, as for a company, becomes a single space.
                rec.Sesso = sesso.ToUpper().PadRight(1)
                rec.ComuneDiNascita = comuneNascita.ToUpper().PadRight(25)
                rec.ProvinciaDiNascita = provinciaNascita.ToUpper().PadRight(2)
                ' Without a birth date the field is eight spaces.
                If dataNascita.HasValue Then
                    rec.DataDiNascita = dataNascita.Value.ToString("yyyyMMdd")
                Else
                    rec.DataDiNascita = New String(" "c, 8)
                End If
                ' ProtocolloDelegaF24 has no MaxLength. A protocol above 9999999, or a negative
                ' one, gives a longer string that Valida does not catch and that lengthens the
                ' line.
                rec.ProtocolloDelegaF24 = F24Helper.IntegerToString(protocolloUnivoco, 7)
                rec.Filler2 = New String(" "c, 7)

                rec.Valida()

                Me.Record_10_DatiContribuente = rec

            End Sub

            ''' <summary>
            ''' Imposta i dati sul domicilio fiscale e gli altri dati
            ''' </summary>
            ''' <param name="comune">Comune del domicilio fiscale</param>
            ''' <param name="provincia">Provincia, indicare utilizzando le sigle delle province come intestazione delle autovetture</param>
            ''' <param name="indirizzo">Via</param>
            ''' <param name="dataPagamento">Data di pagamento</param>
            ''' <param name="periodoImpostaCoincideConAnnoSolare">Indica se il periodo d'imposta coincide con l'anno solare</param>
            ''' <param name="secondoCodiceFiscale">Identificativo del soggetto per il quale è stata presentata la delega:
            ''' - Se il contribuente è un'associazione costituita nella forma di partnership o associazione tra professionisti il record 20 deve contenere il codice fiscale della partnership o del professionista cui si riferisce la quota che si sta pagando. Esempio: un versamento dell'IVA sarà indirizzato alla partnership riportando il suo codice fiscale, mentre un versamento dell'Irpef per un socio dell'associazione dovrà riportare il suo codice fiscale
            ''' - Se il contribuente è un condominio, il record 20 deve contenere il codice fiscale dell'amministratore del condominio qualora tale campo fosse lasciato a spazi non si dà luogo alla registrazione del flusso. La non registrazione e quindi la non trasmissione al sistema informativo della fiscalità di tali versamenti impedirà ai condomini di disporre in via telematica delle informazioni relative al'assolvimento delle obbligazioni fiscali gravanti a loro carico. Esempio l'Irpef versata dall'amministratore, per conto dei condomini, riporta nel Record 20 il codice fiscale del condominio, l'IVA versata dall'amministratore, se operatore separato, dovrà riportare nel record 20 il proprio codice fiscale.
            ''' - nei versamenti unificati i soggetti indicati da punto a) devono riportare nella versione tradizionale del modello il proprio codice fiscale nel link della delega
            ''' </param>
            ''' <param name="codiceIdentificativo">Per le regioni IRAP da utilizzarsi secondo le modalità istruite dall’Agenzia delle Entrate.
            ''' Va indicato se il soggetto e' un INPS per i versamenti contributivi nel caso di diverso codice fiscale tra il debitore e l'iscritto
            ''' Altrimenti in tutti gli altri casi lasciare al valore ".spaces"</param>
            Sub SetDomicilioFiscaleAltriDati(ByVal comune As String, _
                                             ByVal provincia As String, _
                                             ByVal indirizzo As String, _
                                             ByVal dataPagamento As Date, _
                                             ByVal periodoImpostaCoincideConAnnoSolare As Boolean, _
                                             ByVal secondoCodiceFiscale As String, _
                                             ByVal codiceIdentificativo As String)

                Dim rec As New Tracciati.Record_20_DomicilioFiscale_AltriDati

                rec.Filler1 = " "
                rec.TipoRecord = "20"
                ' Records 20, 40, 50_02 and 50_03 copy the progressivo from record 10.
                ' SetDatiContribuente must therefore run before any of their setters, otherwise
                ' this line throws NullReferenceException.
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.Comune = comune.ToUpper().PadRight(25)
                rec.Provincia = provincia.ToUpper().PadRight(2)
                rec.Indirizzo = indirizzo.ToUpper().PadRight(35)
                ' SetPagamento copies this date into record 50_01, so this method must run before
                ' SetPagamento.
                rec.DataPagamento = dataPagamento.ToString("yyyyMMdd")
                ' "0" means the tax period matches the calendar year, and "1" that it does not.
                rec.FlagAnnoImposta = If(periodoImpostaCoincideConAnnoSolare, "0", "1")
                rec.SecondoCodiceFiscale = secondoCodiceFiscale.ToUpper().PadRight(16)
                rec.CodiceIdentificativo = codiceIdentificativo.ToUpper().PadRight(2)
                rec.Filler2 = New String(" "c, 21)

                rec.Valida()

                Me.Record_20_DomicilioFiscale_AltriDati = rec

            End Sub

            ''' <summary>
            ''' Aggiunge un erario alla delega.
            ''' La delega consente al massimo 6 erari.
            ''' Se durante il pagamento non viene inserio alcun erario, il sistema non genera la delega.
            ''' </summary>
            ''' <param name="codiceTributo">Codice tributo</param>
            ''' <param name="riferimentiTributo">Vengono utilizzati per riportare gli estremi identificativi che consentono di individuare l'esatta somma.
            ''' Per i rimborsi deve essere presente l'anno di riferimento, pertanto il riferimento andrà inserito anche nel caso di credito a saldo zero <b>(campo obbligatorio)</b>.
            ''' Diversa è la regola per alcuni tributi locali ove il campo dei riferimenti identificativi è di gestione interna tra comune e
            ''' contribuente (ad esempio in alcuni versamenti ICI)</param>
            ''' <param name="codiceUfficio">Campo riservato all'attività interna degli enti locali.
            ''' Utilizzare il valore default di spazi.</param>
            ''' <param name="codiceAtto">Riservato alle regioni per uso interno</param>
            Public Sub AddErario(ByVal codiceTributo As Tracciati.TributoSezioneErario, _
                                 ByVal riferimentiTributo As String, _
                                 ByVal importoADebitoVersato As Decimal, _
                                 ByVal importoACreditoCompensato As Decimal, _
                                 ByVal codiceUfficio As String, _
                                 ByVal codiceAtto As String)

                ' The check runs before the record is built, so a seventh call throws and the list
                ' keeps six entries. This keeps ProgressivoTributo within two digits, 01 to 06.
                If Me.Erari.Count = 6 Then
                    Throw New ValidationException("La sezione erari consente al massimo 6 records")
                End If

                Dim rec As New Tracciati.Record_40_01_SezioneErario

                rec.Filler1 = " "
                rec.TipoRecord = "40"
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.SubtipoRecord = "01"
                ' Numbers follow insertion order starting at 01, the same order in which AsStringa
                ' writes the erari.
                rec.ProgressivoTributo = F24Helper.IntegerToString((Me.Erari.Count + 1), 2)
                ' The enum value is written as the four-digit tax code, so IVA_Annuale becomes
                ' "6099". A value outside the enum with more than four digits fails MaxLength(4).
                rec.CodiceTributo = F24Helper.IntegerToString(codiceTributo, 4)
                rec.RiferimentiTributo = riferimentiTributo.ToUpper.PadRight(8)
                rec.ImportoADebitoVersato = F24Helper.DecimalToString(importoADebitoVersato, 15)
                ' The exact amount is kept next to the formatted text because the totals in
                ' records 40_02 and 50_01 are summed from these decimals and rounded once.
                ' Example: two lines of 0.005 each print as 0.00, yet the section total prints
                ' 0.01.
                rec.ImportoADebitoVersato_Dec = importoADebitoVersato
                rec.ImportoACreditoCompensato = F24Helper.DecimalToString(importoACreditoCompensato, 15)
                rec.ImportoACreditoCompensato_Dec = importoACreditoCompensato
                rec.CodiceUfficio = codiceUfficio.ToUpper.PadRight(3)
                rec.CodiceAtto = codiceAtto.ToUpper.PadRight(11)
                rec.Filler2 = Space(50)

                rec.Valida()

                Me.Erari.Add(rec)

            End Sub

            ''' <summary>
            ''' Imposta il saldo dela sezione erario. Il sistema calcola il saldo in base agli importi immessi tramite il metodo [AddErario]
            ''' </summary>
            Friend Sub SetSaldoErario()

                Dim rec As New Tracciati.Record_40_02_SaldoSezioneErario

                rec.Filler1 = " "
                rec.TipoRecord = "40" 'Questo è records tipo 40
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.SubtipoRecord = "02" 'Questo è sub records 02

                'Calcolo i totali
                Dim importoADebitoVersato As Decimal = Me.Erari.Sum(Function(e) e.ImportoADebitoVersato_Dec)
                Dim importoACreditoCompensato As Decimal = Me.Erari.Sum(Function(e) e.ImportoACreditoCompensato_Dec)
                ' Example: debits of 100.00 and credits of 150.00 give -50.00. The sign goes to
                ' SegnoSezione as "N", and the field holds the magnitude "000000000005000". A zero
                ' balance is marked "P".
                Dim saldoSezione As Decimal = importoADebitoVersato - importoACreditoCompensato

                rec.TotaleImportoADebitoVersato = F24Helper.DecimalToString(importoADebitoVersato, 15)
                rec.TotaleImportoACreditoCompensato = F24Helper.DecimalToString(importoACreditoCompensato, 15)
                rec.SegnoSezione = If(saldoSezione < 0, "N", "P")
                ' The signed balance is kept for SetPagamento, which copies it into record 50_01.
                rec.SaldoSezione_Dec = saldoSezione
                rec.SaldoSezione = F24Helper.DecimalToString(Math.Abs(saldoSezione), 15)
                rec.Filler2 = Space(62)

                rec.Valida()

                Me.Record_40_02_SaldoSezioneErario = rec

            End Sub

            ''' <summary>
            ''' Imposta i dati per il pagamento
            ''' </summary>
            ''' <param name="cabBancaPassiva">Codice CAB della banca ricevente</param>
            ''' <param name="contoAddebito">Numero del conto di addebito</param>
            ''' <param name="cin">Flag Cin</param>
            ''' <param name="firmatario">Indica la persona che ha firmato la delega o che ha
            ''' effettuato l'operazione</param>
            ''' <param name="codiceFiscale">Codice fiscale del contribuente titolare del pagamento</param>
            ''' <param name="titolarePagamento">Codice che identifica il titolare del
            ''' pagamento</param>
            Sub SetPagamento(ByVal cabBancaPassiva As String, _
                             ByVal contoAddebito As String, _
                             ByVal cin As String, _
                             ByVal firmatario As Tracciati.FlagFirmatario, _
                             ByVal codiceFiscale As String, _
                             ByVal titolarePagamento As Tracciati.TitolarePagamento)

                'Aggiorno il saldo della sezione erario
                Me.SetSaldoErario()

                Dim rec As New Tracciati.Record_50_01_Pagamento

                rec.Filler1 = " "
                rec.TipoRecord = "50"
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.SubtipoRecord = "01"
                ' The passive bank is the receiver code from the header, reached through Flusso,
                ' which IstanziaNuovaDelega sets. SetRecordTesta must have run on that flusso
                ' before this call.
                rec.BancaPassiva = Me.Flusso.RecordTesta.Ricevente
                rec.SportelloBancaPassiva = cabBancaPassiva.PadRight(5)
                rec.ContoAddebito = contoAddebito.ToUpper.PadRight(12)
                rec.Cin = cin.ToUpper.PadRight(1)

                'Saldo della sezione erario e totale dei crediti compensati
                Me.CopiaSaldiInPagamento(rec)

                ' AltriCasi is written as "0". Any other value, including an undefined one, is
                ' written as "1".
                rec.FlagFirmatario = If(firmatario = Tracciati.FlagFirmatario.AltriCasi, "0", "1")
                rec.Filler2 = Space(2)
                rec.CodiceFiscale = codiceFiscale.ToUpper.PadRight(16)
                ' Contribuente is written as "2" and any other value as "3".
                rec.TitolareCCPagamento = If(titolarePagamento = Tracciati.TitolarePagamento.Contribuente, "2", "3")
                rec.DataPagamento = Me.Record_20_DomicilioFiscale_AltriDati.DataPagamento 'Assegno automaticamente la data di pagamento del record 20_DomicilioFiscale_AltriDati
                rec.Filler3 = Space(2)
                rec.TipoCodiceIndividuale = "3"
                rec.CodicePaese = "  "
                rec.CheckDigit = Space(2)
                rec.Filler4 = Space(20)

                rec.Valida()

                Me.Record_50_01_Pagamento = rec

            End Sub

            ''' <summary>
            ''' Copies the section balance of record 40_02 and the total of the compensated credits
            ''' into a payment record. The caller validates the record.
            ''' </summary>
            Friend Sub CopiaSaldiInPagamento(ByVal rec As Tracciati.Record_50_01_Pagamento)

                rec.SaldoFinaleDelegaF24_Dec = Me.Record_40_02_SaldoSezioneErario.SaldoSezione_Dec
                ' SaldoSezione_Dec is signed. When credits exceed debits the value is negative,
                ' and DecimalToString then gives a minus sign plus 15 digits. MaxLength(15) then
                ' makes the caller's Valida throw ValidationException.
                rec.SaldoFinaleDelegaF24 = F24Helper.DecimalToString(rec.SaldoFinaleDelegaF24_Dec, 15)

                ' The credits are summed from the erari rather than read from record 40_02. Both
                ' come from the same list.
                rec.TotaleImportiAcreditoCompensati = F24Helper.DecimalToString(Me.Erari.Sum(Function(e) e.ImportoACreditoCompensato_Dec), 15)

            End Sub

            ''' <summary>
            ''' Imposta i dati per la gestione dell'invio attestazione di pagamento
            ''' </summary>
            ''' <param name="codiceFiscaleMittenteFisico">Il codice fiscale del mittente del supporto fisico. Se l'attestazione del pagamento deve arrivare alla Banca utilizzare lo spazio</param>
            ''' <param name="abiDiRiferimentoDelMittenteFisicoDelFlusso">Se codiceFiscaleMittenteFisico non e' compilato e quindi l'attestazione del pagamento deve arrivare alla Banca, indicare l'ABI</param>
            ''' <param name="cabDiRiferimentoDelMittenteFisicoDelFlusso">Se codiceFiscaleMittenteFisico non e' compilato e quindi l'attestazione del pagamento deve arrivare alla Banca, indicare il CAB (Se CAB manca indicare spazio)</param>
            ''' <param name="CodiceClienteBancario">Se codiceFiscaleMittenteFisico non e' compilato e quindi l'attestazione del pagamento deve arrivare alla Banca, riportare il codice cliente utilizzato nella convenzione con l'Ente/Azienda in oggetto</param>
            ''' <param name="destinatarioStampa">Destinatario</param>
            ''' <param name="denominazioneDestinatarioStampa">Denominazione del destinatario della copia del MODELLO F24 quando il destinatario è diverso dal correntista</param>
            Sub SetGestioneInvioAttestazionePagamento(ByVal codiceFiscaleMittenteFisico As String, ByVal abiDiRiferimentoDelMittenteFisicoDelFlusso As String, ByVal cabDiRiferimentoDelMittenteFisicoDelFlusso As String, ByVal CodiceClienteBancario As String, ByVal destinatarioStampa As Tracciati.DestinatarioStampa, ByVal denominazioneDestinatarioStampa As String)

                Dim rec As New Tracciati.Record_50_02_InvioAttestazionePagamento

                rec.Filler1 = " "
                rec.TipoRecord = "50"
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.SubtipoRecord = "02"
                rec.CodiceFiscaleMittente = codiceFiscaleMittenteFisico.ToUpper.PadRight(16)
                rec.Filler2 = Space(4)
                rec.ABIDiRiferimentoDelMittenteFisicoDelFlusso = abiDiRiferimentoDelMittenteFisicoDelFlusso.PadRight(5)
                rec.CABDiRiferimentoDelMittenteFisicoDelFlusso = cabDiRiferimentoDelMittenteFisicoDelFlusso.PadRight(5)
                rec.CodiceClienteBancario = CodiceClienteBancario.ToUpper.PadRight(20)
                ' TitolareContoCorrenteDiAddebito is written as "1" and any other value as "2".
                ' With "2", the Valida override of this record requires a denomination.
                rec.DestinatarioStampa = If(destinatarioStampa = Tracciati.DestinatarioStampa.TitolareContoCorrenteDiAddebito, "1", "2")
                ' An empty denomination pads to 45 spaces, which that check treats as missing.
                rec.DenominazioneDestinatarioDiStampa = denominazioneDestinatarioStampa.ToUpper.PadRight(45)
                rec.Filler3 = Space(12)

                rec.Valida()

                Me.Record_50_02_InvioAttestazionePagamento = rec

            End Sub

            ''' <summary>
            ''' Imposta informazioni aggiuntive sul destinatario della stampa
            ''' </summary>
            ''' <param name="cap">Codice di avviamento postale</param>
            ''' <param name="comune">Comune del domicilio fiscale del destinatario della copia del modello F24 quando il destinatario è diverso dal correntista</param>
            ''' <param name="provincia">Provincia: indicare utilizzando le sigle delle province come intestazione delle autovetture</param>
            ''' <param name="indirizzo">Indirizzo</param>
            Sub SetInformazioniAggiuntiveDestinatarioStampa(ByVal cap As String, ByVal comune As String, ByVal provincia As String, ByVal indirizzo As String)

                Dim rec As New Tracciati.Record_50_03_InformazioniAggiuntiveDestinatarioStampa

                rec.Filler1 = " "
                rec.TipoRecord = "50"
                rec.ProgressivoDelegaF24 = Me.Record_10_DatiContribuente.ProgressivoDelegaF24
                rec.SubtipoRecord = "03"
                rec.CAP = cap.ToUpper.PadRight(5)
                rec.Comune = comune.ToUpper.PadRight(25)
                rec.Provincia = provincia.ToUpper.PadRight(2)
                rec.Indirizzo = indirizzo.ToUpper.PadRight(34)
                rec.Filler2 = Space(42)

                rec.Valida()

                Me.Record_50_03_InformazioniAggiuntive_DestinatarioStampa = rec

            End Sub

        End Class

#End Region

#Region "Utility"

        Private Class F24Helper

            ''' <summary>
            ''' Converte un decimale nella stringa che rappresenta il tracciato
            ''' </summary>
            ''' <param name="value">Il decimale da convertire</param>
            ''' <param name="length">Lunghezza della stringa da restituire</param>
            Friend Shared Function DecimalToString(ByVal value As Decimal, length As Integer) As String

                ' Math.Round with no mode rounds half to even: 1234.565 becomes 1234.56 and
                ' 1234.575 becomes 1234.58.
                Dim box As Decimal = Math.Round(value, 2)

                ' The field holds cents with no decimal separator, so 1234.56 becomes 123456.
                box = box * 100

                ' A pattern of length zeros left-pads with zeros, so 123456 at length 15 gives
                ' "000000000123456". It does not truncate. Amounts of 10,000,000,000,000.00 or
                ' more give more than length digits, and negative amounts get a leading minus
                ' sign. Fields with MaxLength reject both at Valida.
                Return box.ToString(StrDup(length, "0"))

            End Function

            ''' <summary>
            ''' Converte un intero nella stringa che rappresenta il tracciato
            ''' </summary>
            ''' <param name="value">Numero da convertire</param>
            ''' <param name="length">Lunghezza della stringa da restituire</param>
            Friend Shared Function IntegerToString(ByVal value As Integer, length As Integer) As String
                ' Same padding rule as DecimalToString: 7 at length 7 gives "0000007". A value
                ' with more digits than length, or a negative value, produces a longer string.
                Return value.ToString(StrDup(length, "0"))
            End Function

        End Class

#End Region

#Region "Tracciati"

        ''' <summary>
        ''' Every record here adds up to 120 characters when each field has its set width, and the
        ''' fillers are sized for that. A change to one field's width needs a filler changed by the
        ''' same amount.
        ''' </summary>
        Public Class Tracciati

            ''' <summary>
            ''' Widths: 1+2+5+5+6+20+6+59+1+1+5+2+1+1+5 = 120.
            ''' </summary>
            Friend Class Record_F4_Testa
                Inherits RecordBase

                Public Const Mittente_Len As Integer = 5
                Public Const Ricevente_Len As Integer = 5
                Public Const NomeSupporto_Len As Integer = 20
                Public Const RiferimentiMittente_Len As Integer = 6
                Public Const SoggettoVeicolatore_Len As Integer = 5

                Public Property Filler1 As String
                Public Property TipoRecord As String 'F4

                <MaxLength(Mittente_Len)>
                Public Property Mittente As String '5 lunghezza

                <MaxLength(Ricevente_Len)>
                Public Property Ricevente As String '5 lunghezza

                Public Property DataCreazione As String 'ggmmaa
                <MaxLength(NomeSupporto_Len)>
                Public Property NomeSupporto As String '20 lunghezza

                <MaxLength(RiferimentiMittente_Len)>
                Public Property RiferimentiMittente As String

                Public Property Filler2 As String
                Public Property TipoFlusso As String 'Valorizzare con 2
                Public Property QualificatoreFlusso As String 'Valorizzare con $

                <MaxLength(SoggettoVeicolatore_Len)>
                Public Property SoggettoVeicolatore As String ' Lunghezza 5

                Public Property Filler3 As String
                Public Property CodiceDivisa As String
                Public Property Filler4 As String '1 carattere
                Public Property CampoNonDisponibile As String 'Long 5 char

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.Mittente & Me.Ricevente & Me.DataCreazione & _
                           Me.NomeSupporto & Me.RiferimentiMittente & Me.Filler2 & Me.TipoFlusso & _
                           Me.QualificatoreFlusso & Me.SoggettoVeicolatore & Me.Filler3 & _
                           Me.CodiceDivisa & Me.Filler4 & _
                           Me.CampoNonDisponibile

                End Function

            End Class

            ''' <summary>
            ''' Record per il contribuente
            ''' </summary>
            Friend Class Record_10_DatiContribuente
                Inherits RecordBase

                ''' <summary>
                ''' Widths: 1+2+7+16+24+20+1+25+2+8+7+7 = 120.
                ''' </summary>
                Public Const ProgressivoDelegaF24_Len As Integer = 7 ' Lunghezza 7
                Public Const CodiceFiscale_Len As Integer = 16 ' Lunghezza 16
                Public Const Cognome_Len As Integer = 24 ' Lunghezza 24
                Public Const Nome_Len As Integer = 20 ' Lunghezza 20
                Public Const Sesso_Len As Integer = 1 ' Lunghezza 1
                Public Const ComuneDiNascita_Len As Integer = 25 ' Lunghezza 25
                Public Const ProvinciaDiNascita_Len As Integer = 2 ' Lunghezza 2
                Public Const DataDiNascita_Len As Integer = 8 ' Lunghezza 8
                Public Const ProtocolloDelegaF24_Len As Integer = 7 ' Lunghezza 7

                Public Property Filler1 As String
                Public Property TipoRecord As String '10
                <MaxLength(ProgressivoDelegaF24_Len)>
                Public Property ProgressivoDelegaF24 As String '7 lunghezza
                <MaxLength(CodiceFiscale_Len)>
                Public Property CodiceFiscale As String '16 lunghezza
                Public Property Cognome_RagioneSociale As String '24 lunghezza
                Public Property Nome_RagioneSociale As String '20 lunghezza
                <MaxLength(Sesso_Len)>
                Public Property Sesso As String '1 lunghezza
                <MaxLength(ComuneDiNascita_Len)>
                Public Property ComuneDiNascita As String '25 lunghezza
                <MaxLength(ProvinciaDiNascita_Len)>
                Public Property ProvinciaDiNascita As String '2 lunghezza
                <MaxLength(DataDiNascita_Len)>
                Public Property DataDiNascita As String '8 lunghezza
                Public Property ProtocolloDelegaF24 As String '7 lunghezza
                Public Property Filler2 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.CodiceFiscale & Me.Cognome_RagioneSociale &
                           Me.Nome_RagioneSociale & Me.Sesso & Me.ComuneDiNascita & Me.ProvinciaDiNascita & Me.DataDiNascita & Me.ProtocolloDelegaF24 & Me.Filler2

                End Function

            End Class

            ''' <summary>
            ''' Record per il domicilio fiscale e altri dati
            ''' </summary>
            Friend Class Record_20_DomicilioFiscale_AltriDati
                Inherits RecordBase

                Public Const Comune_Len As Integer = 25 ' Lunghezza 25
                Public Const Provincia_Len As Integer = 2 ' Lunghezza 2
                Public Const Indirizzo_Len As Integer = 35 ' Lunghezza 35
                Public Const SecondoCodiceFiscale_Len As Integer = 16 ' Lunghezza 16
                Public Const CodiceIdentificativo_Len As Integer = 2 ' Lunghezza 2

                Public Property Filler1 As String
                Public Property TipoRecord As String '20
                Public Property ProgressivoDelegaF24 As String '7 lunghezza
                <MaxLength(Comune_Len)>
                Public Property Comune As String '25 lunghezza
                <MaxLength(Provincia_Len)>
                Public Property Provincia As String '2 lunghezza
                <MaxLength(Indirizzo_Len)>
                Public Property Indirizzo As String '35 lunghezza
                Public Property DataPagamento As String 'Nel formato aaaammgg sempre con quattro cifre riferite all'anno
                Public Property FlagAnnoImposta As String
                <MaxLength(SecondoCodiceFiscale_Len)>
                Public Property SecondoCodiceFiscale As String '16 lunghezza
                <MaxLength(CodiceIdentificativo_Len)>
                Public Property CodiceIdentificativo As String
                Public Property Filler2 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.Comune & _
                           Me.Provincia & Me.Indirizzo & Me.DataPagamento & Me.FlagAnnoImposta & _
                           Me.SecondoCodiceFiscale & Me.CodiceIdentificativo & Me.Filler2

                End Function

            End Class

            ''' <summary>
            ''' Widths: 1+2+7+2+2+4+8+15+15+3+11+50 = 120.
            ''' </summary>
            Friend Class Record_40_01_SezioneErario
                Inherits RecordBase

                Public Const CodiceTributo_Len As Integer = 4 ' Lunghezza 4
                Public Const RiferimentiTributo_Len As Integer = 8 ' Lunghezza 8
                Public Const ImportoADebitoVersato_Len As Integer = 15 ' Lunghezza 15
                Public Const ImportoACreditoCompensato_Len As Integer = 15 ' Lunghezza 15
                Public Const CodiceUfficio_Len As Integer = 3 ' Lunghezza 3
                Public Const CodiceAtto_Len As Integer = 11 ' Lunghezza 11

                Public Property Filler1 As String
                Public Property TipoRecord As String '40
                Public Property ProgressivoDelegaF24 As String '7 lunghezza
                Public Property SubtipoRecord As String ' 01
                Public Property ProgressivoTributo As String ' Lunghezza 2
                <MaxLength(CodiceTributo_Len)>
                Public Property CodiceTributo As String ' Lunghezza 4
                <MaxLength(RiferimentiTributo_Len)>
                Public Property RiferimentiTributo As String ' Lunghezza 8
                <MaxLength(ImportoADebitoVersato_Len)>
                Public Property ImportoADebitoVersato As String ' Lunghezza 15
                ''' <summary>
                ''' The _Dec properties are left out of AsStringa. They carry the exact amounts used
                ''' for the totals.
                ''' </summary>
                Public Property ImportoADebitoVersato_Dec As Decimal
                <MaxLength(ImportoACreditoCompensato_Len)>
                Public Property ImportoACreditoCompensato As String ' Lunghezza 15
                Public Property ImportoACreditoCompensato_Dec As Decimal
                <MaxLength(CodiceUfficio_Len)>
                Public Property CodiceUfficio As String ' Lunghezza 3
                <MaxLength(CodiceAtto_Len)>
                Public Property CodiceAtto As String ' Lunghezza 11 
                Public Property Filler2 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.SubtipoRecord &
                           Me.ProgressivoTributo & Me.CodiceTributo & Me.RiferimentiTributo &
                           Me.ImportoADebitoVersato & Me.ImportoACreditoCompensato & Me.CodiceUfficio &
                           Me.CodiceAtto & Me.Filler2

                End Function
            End Class

            ''' <summary>
            ''' Record per la sezione erario del pagamento nella delega
            ''' </summary>
            Friend Class Record_40_02_SaldoSezioneErario
                Inherits RecordBase

                Public Const TotaleImportoADebitoVersato_Len As Integer = 15 ' Lunghezza 15
                Public Const TotaleImportoACreditoCompensato_Len As Integer = 15 ' Lunghezza 15
                Public Const SaldoSezione_Len As Integer = 15 ' Lunghezza 15

                Public Property Filler1 As String
                Public Property TipoRecord As String '40
                Public Property ProgressivoDelegaF24 As String '7 lunghezza
                Public Property SubtipoRecord As String ' 02
                <MaxLength(TotaleImportoADebitoVersato_Len)>
                Public Property TotaleImportoADebitoVersato As String ' Lunghezza 15
                <MaxLength(TotaleImportoACreditoCompensato_Len)>
                Public Property TotaleImportoACreditoCompensato As String ' Lunghezza 15
                Public Property SegnoSezione As String
                <MaxLength(SaldoSezione_Len)>
                Public Property SaldoSezione As String ' Lunghezza 15
                Public Property SaldoSezione_Dec As Decimal
                Public Property Filler2 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.SubtipoRecord &
                           Me.TotaleImportoADebitoVersato & Me.TotaleImportoACreditoCompensato &
                           Me.SegnoSezione & Me.SaldoSezione & Me.Filler2

                End Function
            End Class

            ''' <summary>
            ''' Record generale per il pagamento
            ''' </summary>
            Friend Class Record_50_01_Pagamento
                Inherits RecordBase

                ''' <summary>
                ''' Widths, with BancaPassiva taking the 5 characters of the header's receiver:
                ''' 1+2+7+2+5+5+12+1+15+1+2+16+1+8+15+2+1+2+2+20 = 120.
                ''' </summary>
                Public Const SportelloBancaPassiva_Len As Integer = 5 ' Lunghezza 5
                Public Const ContoAddebito_Len As Integer = 12 ' Lunghezza 12
                Public Const Cin_Len As Integer = 1 ' Lunghezza 1
                Public Const SaldoFinaleDelegaF24_Len As Integer = 15 ' Lunghezza 15
                Public Const CodiceFiscale_Len As Integer = 16 ' Lunghezza 16
                Public Const TotaleImportiAcreditoCompensati_Len As Integer = 15 ' Lunghezza 15

                Public Property Filler1 As String
                Public Property TipoRecord As String '50
                Public Property ProgressivoDelegaF24 As String
                Public Property SubtipoRecord As String 'Se l'operazione è single-record è obbligatorio 01
                'Se i record sono 2 il record va codificato con identificativo 02
                'Se i record sono 3 va codificato con identificativo 03
                Public Property BancaPassiva As String
                <MaxLength(SportelloBancaPassiva_Len)>
                Public Property SportelloBancaPassiva As String
                <MaxLength(ContoAddebito_Len)>
                Public Property ContoAddebito As String
                <MaxLength(Cin_Len)>
                Public Property Cin As String
                <MaxLength(SaldoFinaleDelegaF24_Len)>
                Public Property SaldoFinaleDelegaF24 As String
                Public Property SaldoFinaleDelegaF24_Dec As Decimal
                Public Property FlagFirmatario As String
                Public Property Filler2 As String
                <MaxLength(CodiceFiscale_Len)>
                Public Property CodiceFiscale As String
                Public Property TitolareCCPagamento As String
                Public Property DataPagamento As String 'AAAAMMGG
                <MaxLength(TotaleImportiAcreditoCompensati_Len)>
                Public Property TotaleImportiAcreditoCompensati As String ' Lunghezza 15
                Public Property Filler3 As String
                Public Property TipoCodiceIndividuale As String 'Valorizzare con 3
                Public Property CodicePaese As String
                Public Property CheckDigit As String
                Public Property Filler4 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.SubtipoRecord &
                           Me.BancaPassiva & Me.SportelloBancaPassiva & Me.ContoAddebito &
                           Me.Cin & Me.SaldoFinaleDelegaF24 & Me.FlagFirmatario & Me.Filler2 &
                           Me.CodiceFiscale & Me.TitolareCCPagamento & Me.DataPagamento &
                           Me.TotaleImportiAcreditoCompensati & Me.Filler3 & Me.TipoCodiceIndividuale &
                           Me.CodicePaese & Me.CheckDigit & Me.Filler4

                End Function

            End Class

            ''' <summary>
            ''' Widths: 1+2+7+2+16+4+5+5+20+1+45+12 = 120.
            ''' </summary>
            Friend Class Record_50_02_InvioAttestazionePagamento
                Inherits RecordBase

                Public Const CodiceFiscaleMittente_Len As Integer = 16 ' Lunghezza 16
                Public Const ABIDiRiferimentoDelMittenteFisicoDelFlusso_Len As Integer = 5 ' Lunghezza 5
                Public Const CABDiRiferimentoDelMittenteFisicoDelFlusso_Len As Integer = 5 ' Lunghezza 5
                Public Const CodiceClienteBancario_Len As Integer = 20 ' Lunghezza 20
                Public Const DenominazionedestinatarioDiStampa_Len As Integer = 45 ' Lunghezza 45

                Public Property Filler1 As String
                Public Property TipoRecord As String '50
                Public Property ProgressivoDelegaF24 As String
                Public Property SubtipoRecord As String 'Se l'operazione è single-record è obbligatorio 02
                <MaxLength(CodiceFiscaleMittente_Len)>
                Public Property CodiceFiscaleMittente As String
                Public Property Filler2 As String
                <MaxLength(ABIDiRiferimentoDelMittenteFisicoDelFlusso_Len)>
                Public Property ABIDiRiferimentoDelMittenteFisicoDelFlusso As String
                <MaxLength(CABDiRiferimentoDelMittenteFisicoDelFlusso_Len)>
                Public Property CABDiRiferimentoDelMittenteFisicoDelFlusso As String
                <MaxLength(CodiceClienteBancario_Len)>
                Public Property CodiceClienteBancario As String
                Public Property DestinatarioStampa As String
                <MaxLength(DenominazionedestinatarioDiStampa_Len)>
                Public Property DenominazioneDestinatarioDiStampa As String
                Public Property Filler3 As String

                ''' <summary>
                ''' Ritorna la rappresentazione stringa dell'oggetto
                ''' </summary>
                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.SubtipoRecord &
                           Me.CodiceFiscaleMittente & Me.Filler2 & Me.ABIDiRiferimentoDelMittenteFisicoDelFlusso &
                           Me.CABDiRiferimentoDelMittenteFisicoDelFlusso & Me.CodiceClienteBancario &
                           Me.DestinatarioStampa & Me.DenominazioneDestinatarioDiStampa & Me.Filler3

                End Function

                Public Overrides Sub Valida()

                    MyBase.Valida()

                    ' The base validation runs first, so a length error is reported before this
                    ' rule. A denomination made only of spaces counts as missing.
                    If Me.DestinatarioStampa = "2" AndAlso String.IsNullOrWhiteSpace(Me.DenominazioneDestinatarioDiStampa) Then
                        Throw New ValidationException("Indicare il destinatario di stampa.")
                    End If

                End Sub

            End Class

            ''' <summary>
            ''' Widths: 1+2+7+2+5+25+2+34+42 = 120.
            ''' </summary>
            Friend Class Record_50_03_InformazioniAggiuntiveDestinatarioStampa
                Inherits RecordBase

                Public Const CAP_Len As Integer = 5 ' Lunghezza 5
                Public Const Comune_Len As Integer = 25 ' Lunghezza 25
                Public Const Provincia_Len As Integer = 2 ' Lunghezza 2
                Public Const Indirizzo_Len As Integer = 34 ' Lunghezza 34

                Public Property Filler1 As String
                Public Property TipoRecord As String '50
                Public Property ProgressivoDelegaF24 As String
                Public Property SubtipoRecord As String 'Se l'operazione è single-record è obbligatorio 03
                <MaxLength(CAP_Len)>
                Public Property CAP As String
                <MaxLength(Comune_Len)>
                Public Property Comune As String
                <MaxLength(Provincia_Len)>
                Public Property Provincia As String
                <MaxLength(Indirizzo_Len)>
                Public Property Indirizzo As String
                Public Property Filler2 As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.ProgressivoDelegaF24 & Me.SubtipoRecord &
                           Me.CAP & Me.Comune & Me.Provincia & Me.Indirizzo & Me.Filler2

                End Function

            End Class

            ''' <summary>
            ''' Fields copied from the header carry no attributes here, since they were checked when
            ''' the header was validated. Widths: 1+2+5+5+6+20+6+7+15+15+7+24+1+6 = 120.
            ''' </summary>
            Friend Class Record_EF_Coda
                Inherits RecordBase

                Public Const TotImportiPositivi_Len As Integer = 15 ' Lunghezza 15
                Public Const NumeroRecord_Len As Integer = 7 ' Lunghezza 7

                Public Property Filler1 As String
                Public Property TipoRecord As String 'EF
                Public Property Mittente As String '5 lunghezza
                Public Property Ricevente As String '5 lunghezza
                Public Property DataCreazione As String 'ggmmaa
                Public Property NomeSupporto As String '20 lunghezza
                Public Property RiferimentiMittente As String
                Public Property NumeroDisposizioni As String
                <MaxLength(TotImportiPositivi_Len)>
                Public Property TotImportiPositivi As String
                Public Property TotImportiNegativi As String
                <MaxLength(NumeroRecord_Len)>
                Public Property NumeroRecord As String
                Public Property Filler2 As String
                Public Property CodiceDivisa As String
                Public Property CampoNonDisponibile As String

                Public Function AsStringa() As String

                    Return Me.Filler1 & Me.TipoRecord & Me.Mittente & Me.Ricevente &
                           Me.DataCreazione & Me.NomeSupporto & Me.RiferimentiMittente &
                           Me.NumeroDisposizioni & Me.TotImportiPositivi & Me.TotImportiNegativi &
                           Me.NumeroRecord & Me.Filler2 & Me.CodiceDivisa & Me.CampoNonDisponibile

                End Function

            End Class

            ''' <summary>
            ''' Elenca tutti i possibili tributi della sezione erario
            ''' </summary>
            Public Enum TributoSezioneErario

                ''' <summary>
                ''' These values are the four-digit codes written to record 40_01.
                ''' </summary>
                IVA_Mensile_Gennaio = 6001
                IVA_Mensile_Febbraio = 6002
                IVA_Mensile_Marzo = 6003
                IVA_Mensile_Aprile = 6004
                IVA_Mensile_Maggio = 6005
                IVA_Mensile_Giugno = 6006
                IVA_Mensile_Luglio = 6007
                IVA_Mensile_Agosto = 6008
                IVA_Mensile_Settembre = 6009
                IVA_Mensile_Ottobre = 6010
                IVA_Mensile_Novembre = 6011
                IVA_Mensile_Dicembre = 6012
                IVA_Trimestrale_1_Trimestre = 6031
                IVA_Trimestrale_2_Trimestre = 6032
                IVA_Trimestrale_3_Trimestre = 6033
                IVA_Trimestrale_4_Trimestre = 6034
                IVA_Annuale = 6099


                ' The same codes named after the number itself.
                Iva_a6001 = IVA_Mensile_Gennaio
                Iva_a6002 = IVA_Mensile_Febbraio
                Iva_a6003 = IVA_Mensile_Marzo
                Iva_a6004 = IVA_Mensile_Aprile
                Iva_a6005 = IVA_Mensile_Maggio
                Iva_a6006 = IVA_Mensile_Giugno
                Iva_a6007 = IVA_Mensile_Luglio
                Iva_a6008 = IVA_Mensile_Agosto
                Iva_a6009 = IVA_Mensile_Settembre
                Iva_a6010 = IVA_Mensile_Ottobre
                Iva_a6011 = IVA_Mensile_Novembre
                Iva_a6012 = IVA_Mensile_Dicembre
                Iva_a6031 = IVA_Trimestrale_1_Trimestre
                Iva_a6032 = IVA_Trimestrale_2_Trimestre
                Iva_a6033 = IVA_Trimestrale_3_Trimestre
                Iva_a6034 = IVA_Trimestrale_4_Trimestre
                Iva_a6099 = IVA_Annuale
            End Enum

            ''' <summary>
            ''' Elenca il codice persona che ha firmato la delega o che ha effettuato l'operazione
            ''' </summary>
            Public Enum FlagFirmatario

                ''' <summary>
                ''' SetPagamento writes this value as "0" and every other value as "1".
                ''' </summary>
                AltriCasi = 0

                ''' <summary>
                ''' Erede, genitori, tutore o curatore del contribuente
                ''' </summary>
                Erede_Genitore_Tutore_CuratoreDelContribuente = 1

                Contribuente_AC = AltriCasi
                Gestore_DC = Erede_Genitore_Tutore_CuratoreDelContribuente
            End Enum

            ''' <summary>
            ''' Codice che identifica il titolare del pagamento
            ''' </summary>
            Public Enum TitolarePagamento
                ''' <summary>
                '''Contribuente
                ''' </summary>
                Contribuente = 0

                ''' <summary>
                '''Mittente
                ''' </summary>
                Mittente = 1

                Contribuente_0 = Contribuente
                Contribuente_1 = Mittente
            End Enum

            ''' <summary>
            ''' The enum values are not the codes in the file: 0 is written as "1" and 1 as "2".
            ''' </summary>
            Public Enum DestinatarioStampa
                ''' <summary>
                ''' Titolare c/c di addebito (correntista)
                ''' </summary>
                TitolareContoCorrenteDiAddebito = 0

                ''' <summary>
                ''' Indicato al Record 50_03
                ''' </summary>
                IndicatoAlRecord_50_03 = 1

                Contribuente_0 = TitolareContoCorrenteDiAddebito
                Proponente_1 = IndicatoAlRecord_50_03
            End Enum


            ''' <summary>
            ''' Classe base di un record
            ''' </summary>
            Friend MustInherit Class RecordBase

                ''' <summary>
                ''' Valida l'oggetto
                ''' </summary>
                Public Overridable Sub Valida()

                    ' The context wraps the concrete record, so the attributes declared on the
                    ' derived class are the ones checked.
                    Dim ctx As New ValidationContext(Me)

                    ' With validateAllProperties set to True the MaxLength attributes are checked;
                    ' with False only Required attributes would be. The first failing property
                    ' throws ValidationException, and a Nothing value passes MaxLength.
                    Validator.ValidateObject(Me, ctx, True)

                End Sub

            End Class

        End Class

#End Region

    End Class

End Namespace
