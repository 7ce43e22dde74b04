' Loads the instalments to pay in a mass outgoing payment run, checks the filters and the selected
' instalments, and writes a SEPA credit transfer payment request as an XML file. Both loaders call
' ValidaFiltri first, which reports failure through the shared _MessaggioValidazione field, and
' then query the data layer. For purchase invoices with withholding tax split over several
' instalments, the last instalment's withholding is recalculated from the others.
' FileSEPA.CreaFilePaymentRequest groups the selected instalments and fills one request builder in
' order: header, issuer, then one credit transfer per group. It then saves the XML and may lock
' the single distinta involved.
Imports System.IO
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common
Imports SAPbobsCOM

Partial Public Class ServiziPagamentoMassivoUscita

    ''' <summary>
    ''' Written only by ValidaFiltri and only when it returns False. It is never cleared, so it is
    ''' meaningful only right after a False result. Being Shared, it is one value for all callers.
    ''' </summary>
    Private Shared _MessaggioValidazione As String = ""

#Region "GetData"

    Public Shared Function GetFattureAcquisto(dataScadenzaDa As Date?, dataScadenzaA As Date?, metodoPagamento As String, cardCode As String, distinta As DistintaPagamentoMassivo, ordinamentoPerFornitore As Boolean, idFiliale As Integer?, includiPagamentiBloccati As Boolean, includiDivisaEstera As Boolean, gruppoBP As Integer?) As IList(Of DtoPagamentoMassivoUscita)

        If Not ValidaFiltri(dataScadenzaDa, dataScadenzaA, metodoPagamento, cardCode, distinta, idFiliale, gruppoBP) Then
            Throw New ValidationException(_MessaggioValidazione)
        End If

        ' True when no distinta is given or the distinta is open; False only for a closed
        ' distinta. For example, with distinta Nothing, distinta?.Chiusa is Nothing, the If yields
        ' False, and the flag becomes True.
        Dim soloDistinteAperte As Boolean = Not If(distinta?.Chiusa, False)

        ' The Nothing after soloDistinteAperte is the argument that the reload below fills with a
        ' single DocEntry.
        Dim lstRate = DAL.PagamentoMassivoUscitaDM.GetFattureAcquisto(dataScadenzaDa, dataScadenzaA, metodoPagamento, cardCode, distinta?.Id, ordinamentoPerFornitore, idFiliale, includiPagamentiBloccati, includiDivisaEstera, soloDistinteAperte, Nothing, gruppoBP)

        'ricalcolo ultima rata
        'Esame di tutte le rate che presentano NumRata = NumRate
        Dim lstUltimeRate = lstRate.Where(Function(d) d.CategoriaRitenutaAccontoPagamento AndAlso d.NumRate > 1 AndAlso d.NumRata = d.NumRate)

        ' Only last instalments of documents that have withholding and more than one instalment
        ' are candidates. Grouping by DocEntry and NumRate gives one group per document.
        If lstUltimeRate.Any Then
            For Each gruppoRate In From Rata In lstUltimeRate Group Rata By Rata.DocEntry, Rata.NumRate Into Rate = Group

                'register del documento completo: se non presente in lstRate lo ricarica per lavorarci
                If lstRate.Where(Function(d) d.DocEntry = gruppoRate.DocEntry).Count = gruppoRate.NumRate Then
                    'lstRate contiene tutte le rate attese
                    RicalcolaUltimaRata(lstRate, lstRate, gruppoRate.DocEntry, gruppoRate.NumRate)
                Else
                    'lstRate non contiene tutte le rate attese
                    Dim lstCompleta = DAL.PagamentoMassivoUscitaDM.GetFattureAcquisto(Nothing, Nothing, "", "", "", ordinamentoPerFornitore, Nothing, True, True, False, gruppoRate.DocEntry, Nothing)
                    ' The sum comes from the complete list, but the corrected instalment is the
                    ' one inside lstRate, so the caller sees the change.
                    RicalcolaUltimaRata(lstCompleta, lstRate, gruppoRate.DocEntry, gruppoRate.NumRate)

                End If

            Next
        End If

        ' Instalments other than the recalculated last ones are returned exactly as the data layer
        ' produced them.
        Return lstRate

    End Function

    ''' <summary>
    ''' The last instalment receives the document's total withholding minus the withholding of all
    ''' its other instalments, so any rounding remainder ends up there. For example, a total of
    ''' 100.00 over three instalments of 33.33 gives the last one 100.00 − 66.66 = 33.34.
    ''' </summary>
    Private Shared Sub RicalcolaUltimaRata(listaDtoInput As IList(Of DtoPagamentoMassivoUscita), listaDtoOutput As IList(Of DtoPagamentoMassivoUscita), docEntry As Integer, numRate As Integer)

        Dim sommaImportoRitenutaAccontoPagamentoRate = listaDtoInput.Where(Function(d) d.DocEntry = docEntry And d.NumRata <> numRate).Sum(Function(d) d.ImportoRitenutaAccontoRata)

        ' The instalment always exists in the output list, because the caller took its DocEntry
        ' and NumRate from that list.
        Dim rataOutput = listaDtoOutput.First(Function(d) d.DocEntry = docEntry And d.NumRata = numRate)

        rataOutput.ImportoRitenutaAccontoRata = rataOutput.ImportoTotaleRitenutaAcconto - sommaImportoRitenutaAccontoPagamentoRate
        ' The residue depends on the withholding amount, so it has to be recomputed after the
        ' amount changes.
        rataOutput.ResiduoRata = rataOutput.CalcolaResiduoRata

    End Sub

    ''' <summary>
    ''' Returns False for an unknown distinta, or for a distinta with a non-blank Id combined with
    ''' any date, payment method, partner, branch or group filter. A distinta with a blank Id counts
    ''' as no distinta. Ordering and include flags are never checked.
    ''' </summary>
    Private Shared Function ValidaFiltri(dataScadenzaDa As Date?, dataScadenzaA As Date?, metodoPagamento As String, cardCode As String, distinta As DistintaPagamentoMassivo, idFiliale As Integer?, idGruppoBP As Integer?) As Boolean

        Dim idDistinta As String = ""

        If distinta IsNot Nothing Then
            If TypeOf distinta Is DistintaPagamentoMassivoSconosciuta Then
                _MessaggioValidazione = "Distinta sconosciuta."
                Return False
            End If
            idDistinta = distinta.Id
        End If

        If Not String.IsNullOrWhiteSpace(idDistinta) Then
            If (dataScadenzaDa.HasValue OrElse
                dataScadenzaA.HasValue OrElse
                Not String.IsNullOrWhiteSpace(metodoPagamento) OrElse
                Not String.IsNullOrWhiteSpace(cardCode) OrElse
                idFiliale.HasValue OrElse idGruppoBP.HasValue) Then
                _MessaggioValidazione = "Non è possibile utilizzare il filtro distinta contemporaneamente ad altri filtri."
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Uses the same validation and open-distinta rule as the purchase loader, but applies no
    ''' last-instalment recalculation and returns the data-layer result directly.
    ''' </summary>
    Public Shared Function GetDocumentiVendita(dataScadenzaDa As Date?, dataScadenzaA As Date?, metodoPagamento As String, cardCode As String, distinta As DistintaPagamentoMassivo, ordinamentoPerRagioneSociale As Boolean, idFiliale As Integer?,
                                          includiPagamentiBloccati As Boolean, includiDivisaEstera As Boolean, idGruppoBP As Integer?) As IList(Of DtoPagamentoMassivoUscita)

        If Not ValidaFiltri(dataScadenzaDa, dataScadenzaA, metodoPagamento, cardCode, distinta, idFiliale, idGruppoBP) Then
            Throw New ValidationException(_MessaggioValidazione)
        End If

        Dim soloDistinteAperte As Boolean = Not If(distinta?.Chiusa, False)

        Return DAL.PagamentoMassivoUscitaDM.GetDocumentiVendita(dataScadenzaDa, dataScadenzaA, metodoPagamento, cardCode, distinta?.Id, ordinamentoPerRagioneSociale, idFiliale, includiPagamentiBloccati, includiDivisaEstera, soloDistinteAperte, idGruppoBP)

    End Function

#End Region

#Region "Validazione"

    ''' <summary>
    ''' Stops at the first failing instalment and reports why through messaggioValidazione. An empty
    ''' list passes.
    ''' </summary>
    Public Shared Function ValidaRegistraPagamento(rate As IList(Of DtoPagamentoMassivoUscita), ByRef messaggioValidazione As String) As Boolean

        'Importo del pagamento pari a zero/negativo
        For Each r In rate
            If r.ImportoPagamento = 0 Then
                messaggioValidazione = "Indicare l'importo del pagamento."
                Return False
            End If
            ' Equality with the residue is allowed, so a payment may settle the instalment
            ' exactly.
            If r.ImportoPagamento > r.ResiduoRata Then
                messaggioValidazione = "L'importo del pagamento supera il residuo."
                Return False
            End If
        Next

        'Al max 1 distinta presente tra le righe selezionate
        If rate.Any(Function(r) Not String.IsNullOrWhiteSpace(r.IdDistinta)) Then
            ' Blank and Nothing IDs are counted as values too. Mixing instalments of one distinta
            ' with instalments that have none therefore fails: {"D1", Nothing} gives two distinct
            ' values.
            If rate.Select(Function(r) r.IdDistinta).Distinct.Count > 1 Then
                messaggioValidazione = "In presenza di una distinta le rate selezionate devono riguardare una sola distinta."
                Return False
            End If
        End If

        Return True

    End Function

#End Region

#Region "File Bonifici"

    Partial Public Class FileSEPA

        ''' <summary>
        ''' Returns the full path of the saved XML. It throws if the list is empty, if the house
        ''' bank account or any partner cannot be found, or if the grouping is unsupported. All of
        ''' these happen before the file is saved.
        ''' </summary>
        Public Shared Function CreaFilePaymentRequest(dataEsecuzione As Date, metodoPagamento As String, addebitoCumulativo As Boolean, idBancaInterna As Integer, causale As String, descrizioneCausale As String, rate As IList(Of DtoPagamentoMassivoUscita), raggruppamento As BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA) As String

            If Not rate.Any Then
                Throw New ValidationException("Nessuna rata selezionata.")
            End If

            Dim admininfo As SAPbobsCOM.AdminInfo = mdlMain.Company.GetCompanyService().GetAdminInfo()
            Dim pmt_mng As New PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziCBIPaymentRequest()
            ' One timestamp is used both for the file identifier and for the header creation date.
            Dim DataOggi As Date = Date.Now

            'Controllo esistenza conto banca
            Dim housebkItem As SAPbobsCOM.HouseBankAccounts = mdlMain.Company.GetBusinessObject(BoObjectTypes.oHouseBankAccounts)
            If housebkItem.GetByKey(idBancaInterna) Then

                ' The identifier serves as the message ID, the payment-information ID and the file
                ' name. Its resolution is one second, so two calls within the same second produce
                ' the same name.
                Dim IDFile As String = String.Format("SEPAPR-{0}", DataOggi.ToString("yyyyMMdd-HHmmss"))

                'Raggruppamento delle rate selezionate sulla base del tracciato impostato nei parametri
                Dim lstFileSEPA As IEnumerable(Of DtoFileSEPA)
                ' Each group becomes one credit transfer whose amount is the sum of
                ' ImportoPagamento of its instalments. Two instalments of one invoice yield two
                ' transfers under BPeDivisaeDoc. Under BPeDivisa they yield one, because DocEntry
                ' is still a key. Under UnicoBPeDivisa they also yield one, merged with that
                ' partner's other documents in the same currency.
                Select Case raggruppamento
                    Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.BPeDivisaeDoc
                        lstFileSEPA = From Rata In rate
                                      Group Rata By Rata.CardCode, Rata.CardName, Rata.Divisa, Rata.DocEntry, Rata.NumRata Into TotPagamento = Sum(Rata.ImportoPagamento), RateDelGruppo = Group
                                      Select New DtoFileSEPA With
                                      {
                                          .CardCode = CardCode,
                                          .CardName = CardName,
                                          .Divisa = Divisa,
                                          .IBAN = "",
                                          .DocEntry = DocEntry,
                                          .NumRata = NumRata,
                                          .TotPagamento = TotPagamento,
                                          .Rate = RateDelGruppo
                                      }
                    Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.BPeDivisa
                        lstFileSEPA = From Rata In rate
                                      Group Rata By Rata.CardCode, Rata.CardName, Rata.Divisa, Rata.DocEntry Into TotPagamento = Sum(Rata.ImportoPagamento), RateDelGruppo = Group
                                      Select New DtoFileSEPA With
                                      {
                                          .CardCode = CardCode,
                                          .CardName = CardName,
                                          .Divisa = Divisa,
                                          .IBAN = "",
                                          .DocEntry = DocEntry,
                                          .TotPagamento = TotPagamento,
                                          .Rate = RateDelGruppo
                                      }
                    Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.UnicoBPeDivisa
                        lstFileSEPA = From Rata In rate
                                      Group Rata By Rata.CardCode, Rata.CardName, Rata.Divisa Into TotPagamento = Sum(Rata.ImportoPagamento), RateDelGruppo = Group
                                      Select New DtoFileSEPA With
                                      {
                                          .CardCode = CardCode,
                                          .CardName = CardName,
                                          .Divisa = Divisa,
                                          .IBAN = "",
                                          .TotPagamento = TotPagamento,
                                          .Rate = RateDelGruppo
                                      }
                    Case Else
                        Throw New ApplicationException(String.Format("Raggruppamento {0} non supportato.", raggruppamento.ToString))
                End Select

                ' The full address is normalised and capped at 1000 characters first, so that the
                ' split below works on the cleaned text.
                Dim indirizzoSt As String = Str_SEPA(admininfo.Address, 1000)
                Dim indirizzo70 As String = Str_SEPA(indirizzoSt, 70)
                Dim indirizzo70Add As String = ""
                ' The text past the first 70 characters of the full address goes into the
                ' second address line, itself cut to 70.
                If indirizzoSt.Length > 70 Then
                    indirizzo70Add = Str_SEPA(indirizzoSt.Substring(70), 70)
                End If
                ' The transaction count is the number of groups, not of instalments. The control
                ' sum is the total of every selected ImportoPagamento, which equals the sum of the
                ' group totals.
                pmt_mng.AddHeader(IDFile, DataOggi, CStr(lstFileSEPA.Count), rate.Sum(Function(r) r.ImportoPagamento), Str_SEPA(admininfo.CompanyName, 70), IDFile, metodoPagamento, addebitoCumulativo, "SEPA", dataEsecuzione, Str_SEPA(admininfo.CompanyName, 70), admininfo.Country, indirizzo70, indirizzo70Add, admininfo.FederalTaxID, "ADE", housebkItem.IBAN, housebkItem.BICSwiftCode, housebkItem.BankCode, "SLEV")

                ' The issuer is identified by FederalTaxID3 if set, otherwise by the SEPA creditor
                ' ID, both with scheme "CBI". Failing both, the tax ID is used with scheme "ADE".
                If Not String.IsNullOrWhiteSpace(admininfo.FederalTaxID3) Then
                    pmt_mng.AddEmittente(admininfo.FederalTaxID3, "CBI")
                ElseIf Not String.IsNullOrWhiteSpace(admininfo.SEPACreditorID) Then
                    pmt_mng.AddEmittente(admininfo.SEPACreditorID, "CBI")
                Else
                    pmt_mng.AddEmittente(admininfo.FederalTaxID, "ADE")
                End If

                ' A single partner object is reused and reloaded by GetByKey for each group.
                Dim BPItem As SAPbobsCOM.BusinessPartners = mdlMain.Company.GetBusinessObject(BoObjectTypes.oBusinessPartners)

                For i As Integer = 0 To lstFileSEPA.Count - 1

                    Dim FileSEPA = lstFileSEPA.ElementAtOrDefault(i)

                    If BPItem.GetByKey(FileSEPA.CardCode) Then
                        Dim id_fiscale As String
                        ' Companies are identified by their tax ID, private persons by
                        ' AdditionalID.
                        If BPItem.CompanyPrivate = SAPbobsCOM.BoYesNoEnum.tNO Then
                            id_fiscale = BPItem.FederalTaxID
                        Else
                            id_fiscale = BPItem.AdditionalID
                        End If

                        Dim schema_id As String
                        If BPItem.Country = Servizi.Context.NazioneItalia Then
                            schema_id = "ADE"
                        Else
                            ' Only Italian partners get an identification scheme. For all others
                            ' the scheme is Nothing.
                            schema_id = Nothing
                        End If

                        Dim endtoendid As String = Nothing
                        Dim ultimateid As String = Nothing
                        ' Both IDs are the group's 1-based position in the file, so the third
                        ' group gets "3".
                        endtoendid = CStr(i + 1)
                        ultimateid = endtoendid
                        Dim iban As String = ""

                        Dim indirizzoDestinatario As String
                        Dim localitaDestinatario As String

                        'Ricerca IBAN
                        For iii As Integer = 0 To BPItem.BPBankAccounts.Count - 1
                            BPItem.BPBankAccounts.SetCurrentLine(iii)
                            If BPItem.DefaultBankCode = BPItem.BPBankAccounts.BankCode AndAlso BPItem.DefaultAccount = BPItem.BPBankAccounts.AccountNo Then
                                iban = BPItem.BPBankAccounts.IBAN
                                FileSEPA.IBAN = iban
                            End If
                        Next

                        indirizzoDestinatario = BPItem.Address
                        ' The outer spaces are trimmed, but inner double spaces stay when a middle
                        ' field is empty.
                        localitaDestinatario = String.Format("{0} {1} {2} {3}", BPItem.ZipCode, BPItem.City, BPItem.BillToState, BPItem.Country).Trim

                        ' The remittance lines hold the description first, then one reference for
                        ' each instalment in the group.
                        pmt_mng.AddCreditTransfer(endtoendid, ultimateid, causale, FileSEPA.Divisa, FileSEPA.TotPagamento, Str_SEPA(FileSEPA.CardName, 70), BPItem.Country, indirizzoDestinatario, localitaDestinatario, id_fiscale, schema_id, iban, BuildArrayDettagli(Str_SEPA(descrizioneCausale, 140), FileSEPA.Rate))

                    Else
                        Throw New ValidationException($"BP {FileSEPA.CardCode} non trovato.")
                    End If

                Next

                ' The company's XML folder is used when it exists; otherwise the system temp
                ' folder is used. In both cases files go into the FilesSEPA subfolder, which
                ' CreateDirectory leaves unchanged if it is already there.
                Dim DirPath As String = admininfo.XMLFileFolderPath

                If Not Directory.Exists(DirPath) Then
                    DirPath = Path.GetTempPath()
                End If

                DirPath = Path.Combine(DirPath, "FilesSEPA")

                'creo la cartella se non esiste
                System.IO.Directory.CreateDirectory(DirPath)

                Dim filePath = Path.Combine(DirPath, IDFile & ".xml")
                pmt_mng.SaveToXml(filePath)

                'Imposto bloccata a true e il conto co.ge.
                'Solo se la selezione coinvolge rate appartenenti ad una stessa distinta aperta
                Dim IdDistinta As String = Nothing
                ' The distinta is updated only after the file has been saved, and only when
                ' exactly one non-blank distinta appears. Its ID is taken from the first
                ' instalment, so nothing is updated when that instalment has no distinta.
                If rate.Where(Function(R) Not String.IsNullOrWhiteSpace(R.IdDistinta)).Select(Function(R) R.IdDistinta).Distinct.Count = 1 Then 'Tutte le rate selezionate con distinta risultano appartenere alla stessa distinta
                    IdDistinta = rate.First.IdDistinta
                    If Not String.IsNullOrWhiteSpace(IdDistinta) Then
                        Dim dto As DistintaPagamentoMassivo = ServiziDistintaPagamentoMassivo.GetByKey(IdDistinta)
                        ' Locks the distinta and records the house bank's G/L account and the
                        ' requested execution date.
                        dto.Bloccata = True
                        dto.CodiceContoCoGeBancaInterna = housebkItem.GLAccount
                        dto.DataRichiestaEsecuzionePagamento = dataEsecuzione
                        ServiziDistintaPagamentoMassivo.Aggiorna(dto)
                    End If
                End If

                Return filePath

            Else
                Throw New ValidationException($"Banca interna {idBancaInterna} non trovata.")
            End If

        End Function

        ''' <summary>
        ''' Blank descriptions are skipped. The instalment references follow the order of the group.
        ''' </summary>
        Private Shared Function BuildArrayDettagli(causale As String, rate As IEnumerable(Of DtoPagamentoMassivoUscita)) As String()
            Dim lst As New List(Of String)

            If Not String.IsNullOrWhiteSpace(causale) Then
                lst.Add(causale)
            End If

            For Each Rata In rate
                lst.Add(BuildStrRiferimentoDoc(Rata))
            Next

            Return lst.ToArray

        End Function

        ''' <summary>
        ''' Builds "&lt;type code&gt; &lt;reference or number&gt; del &lt;short date&gt; rata
        ''' &lt;n&gt;", adding "/CIG x" and "/CUP y" when present. For example, reference "123",
        ''' instalment 2 and CIG "ABC" give "&lt;code&gt; 123 del &lt;date&gt; rata 2/CIG ABC". The
        ''' date follows the current culture, and the result is capped at 140 characters.
        ''' </summary>
        Private Shared Function BuildStrRiferimentoDoc(rata As DtoPagamentoMassivoUscita) As String
            Dim str As String = ""

            str = Common.Servizi.ServiziDocumento.GetCodiceTipoDocumento(rata.TipoOggetto) & " "
            If String.IsNullOrWhiteSpace(rata.NumeroRiferimento) Then
                str &= rata.NumDoc
            Else
                str &= rata.NumeroRiferimento
            End If
            str &= " del " & rata.DataDoc.ToShortDateString
            str &= " rata " & rata.NumRata
            If Not String.IsNullOrWhiteSpace(rata.CIG) Then
                str &= String.Format("/CIG {0}", rata.CIG)
            End If
            If Not String.IsNullOrWhiteSpace(rata.CUP) Then
                str &= String.Format("/CUP {0}", rata.CUP)
            End If

            Return Str_SEPA(str, 140)

        End Function

        ''' <summary>
        ''' Padding before Substring means shorter strings do not throw, and the result is trimmed
        ''' after the cut. The length is capped before the replacements, so each accented vowel
        ''' turned into vowel plus apostrophe adds one character beyond maxLength. Double spaces are
        ''' reduced in a single pass, so four spaces become two. Line breaks become spaces after
        ''' that pass. A Nothing input throws on PadRight.
        ''' </summary>
        Private Shared Function Str_SEPA(ByVal sStringa As String, ByVal maxLength As Integer) As String

            Return Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(sStringa.PadRight(maxLength).Substring(0, maxLength).Trim, "à", "a'"), "è", "e'"), "é", "e'"), "ì", "i'"), "ò", "o'"), "ù", "u'"), "  ", " "), vbCrLf, " "), vbCr, " ")

        End Function


    End Class

#End Region


End Class
