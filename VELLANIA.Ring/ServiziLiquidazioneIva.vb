' Computes Italian periodic VAT settlements (liquidazioni IVA) from posted tax data, prints them
' through a Crystal Reports document and writes the F24 electronic payment file for the amount
' owed. GetLiquidazioneIva is the entry point. It first seeds the carried-over credit and opening
' plafond from the previous settlement or from parameters. An annual period then sums the year's
' stored sub-annual settlements, while any other period aggregates database rows into debit/credit
' buckets and plafond totals. SetDebitoCredito nets debit/credit pairs so only one side stays
' non-zero. Page numbers chain from one settlement to the next: GetPaginaIniziale continues after
' the last stored PaginaFinale, and AggiornaPaginaFinale stores the new final page once the
' report's page count is known.
Imports PRINOFEN.Common.Servizi.ComunicazioniElettroniche
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.BO.LiquidazioneIVA
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.Servizi

''' <summary>
''' Holds no fields; methods that need the company connection or settings read them from mdlMain.
''' </summary>
Public Class ServiziLiquidazioneIva

    ''' <summary>
    ''' Groups the F24 export: file naming, input validation and building the single-delegation flow
    ''' that is written to disk.
    ''' </summary>
    Public Class F24Telematico

        ''' <summary>
        ''' Costruisce il nome del file F24 in funzione del progressivo passato.
        ''' Il formato del nome file è anno_PeriodoLiquidazioneIva_progressivo.F24
        ''' </summary>
        ''' <returns>Il nome del file F24</returns>
        Public Shared Function BuildFileName(ByVal liquidazione As LiquidazioneIVA, ByVal progressivo As Integer) As String
            ' The progressive number is inserted without padding, so progressivo 3 yields a name
            ' ending in "_3.F24"; Anno and Periodo appear in their default string form.
            Return String.Format("{0}_{1}_{2}.F24", liquidazione.Anno, liquidazione.Periodo, progressivo)
        End Function

        ''' <summary>
        ''' Checks the inputs GeneraFile needs in a fixed order and stops at the first gap, so
        ''' messaggioValidazione names exactly one missing value; the message is cleared first, so
        ''' True always comes with an empty message.
        ''' </summary>
        Private Shared Function ValidaGeneraFile(ByVal liq As LiquidazioneIVA, ByVal dataCreazione As Date, ByVal valori As ValoriDefaultF24Telematico, ByVal codiceFiscaleContribuente As String, ByVal ragioneSocialeContribuente As String, ByVal dataPagamento As Date, ByRef messaggioValidazione As String) As Boolean
            messaggioValidazione = ""

            ' Both dates are checked the same way because both are written into the flow: the
            ' creation date in the header and the payment date in the domicile section.
            If VELLANIA.Common.AddOn.DateIsNull(dataCreazione) Then
                messaggioValidazione = "Indicare la data di creazione."
                Return False
            End If

            ' The two SIA codes feed the header record built in GeneraFile.
            If String.IsNullOrWhiteSpace(valori.Intestazione_CodiceSiaMittente) Then
                messaggioValidazione = "Indicare il codice SIA del mittente."
                Return False
            End If

            If String.IsNullOrWhiteSpace(valori.Intestazione_CodiceSiaVeicolatore) Then
                messaggioValidazione = "Indicare il codice SIA del veicolatore."
                Return False
            End If

            ' Taxpayer fiscal code and name come from the arguments rather than from valori, so
            ' the caller supplies them for each file.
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

            If VELLANIA.Common.AddOn.DateIsNull(dataPagamento) Then
                messaggioValidazione = "Indicare la data del pagamento."
                Return False
            End If

            ' -1 is treated as no bank selected; any other id is still checked for existence by
            ' GeneraFile through GetByKey.
            If valori.Pagamento_IdContoBancaInternaPassiva = -1 Then
                messaggioValidazione = "Indicare la banca passiva."
                Return False
            End If

            ' These enum checks reject Nessuno; GeneraFile later maps only the non-Nessuno members
            ' onto the file layout, so this is what guarantees a usable value there.
            If valori.Pagamento_Firmatario = ValoriDefaultF24Telematico.EnFirmatario.Nessuno Then
                messaggioValidazione = "Indicare il firmatario."
                Return False
            End If

            If valori.Pagamento_TitolarePagamento = ValoriDefaultF24Telematico.EnTitolarePagamento.Nessuno Then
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

            ' ABI and CAB identify the proposing bank in the payment receipt section.
            If String.IsNullOrWhiteSpace(valori.AttestazionePagamento_AbiMittente) Then
                messaggioValidazione = "Indicare l'ABI della banca proponente."
                Return False
            End If

            If String.IsNullOrWhiteSpace(valori.AttestazionePagamento_CabMittente) Then
                messaggioValidazione = "Indicare il CAB della banca proponente."
                Return False
            End If

            ' Only the recipient kind is required here; its address fields go into the file only
            ' when the recipient is TerzoIncaricato.
            If valori.AttestazionePagamento_DestinatarioStampa_Destinatario = ValoriDefaultF24Telematico.EnDestinatarioStampa.Nessuno Then
                messaggioValidazione = "Indicare il destinatario della stampa."
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds a one-delegation F24 flow for the settlement's payable total and writes it to
        ''' nomeFile. It throws ValidationException before anything is written if validation fails
        ''' or the house bank account id is not found. The tax code and instalment string depend on
        ''' the period type of liq.Periodo. Bank branch, account number and control key come from
        ''' the house bank record.
        ''' </summary>
        Public Shared Sub GeneraFile(ByVal liq As LiquidazioneIVA, ByVal dataCreazione As Date, ByVal nomeFile As String, ByVal valori As ValoriDefaultF24Telematico, ByVal codiceFiscaleContribuente As String, ByVal ragioneSocialeContribuente As String, ByVal protocolloUnivoco As Integer, ByVal dataPagamento As Date)
            Dim impostazioniBancaPassiva As SAPbobsCOM.HouseBankAccounts

            Dim flusso As ServiziF24Telematico.FlussoF24
            Dim delega As ServiziF24Telematico.DelegaF24

            Dim tributoDebitoCreditoVersato As ServiziF24Telematico.Tracciati.TributoSezioneErario
            Dim rateazione As String
            Dim messaggio As String = ""
            Dim p As PeriodoIva
            Dim flagFirmatario As ServiziF24Telematico.Tracciati.FlagFirmatario
            Dim titolarePagamento As ServiziF24Telematico.Tracciati.TitolarePagamento
            Dim destinatarioStampa As ServiziF24Telematico.Tracciati.DestinatarioStampa

            ' Validation runs before the bank lookup, so an unselected bank (-1) is reported by
            ' message rather than by a failed lookup.
            If Not (ValidaGeneraFile(liq, dataCreazione, valori, codiceFiscaleContribuente, ragioneSocialeContribuente, dataPagamento, messaggio)) Then
                Throw New ValidationException(messaggio)
            End If
            ' Loads the house bank account through the SAPbobsCOM API; its BankCode goes into the
            ' header, and Branch, AccNo and ControlKey go into the payment section.
            impostazioniBancaPassiva = CType(mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oHouseBankAccounts), SAPbobsCOM.HouseBankAccounts)
            ' GetByKey returns False when no house bank account has that id, and the id is echoed
            ' in the exception message.
            If Not (impostazioniBancaPassiva.GetByKey(valori.Pagamento_IdContoBancaInternaPassiva)) Then
                Throw New ValidationException(String.Format("Banca interna {0} non trovata.", valori.Pagamento_IdContoBancaInternaPassiva))
            End If

            flusso = New ServiziF24Telematico.FlussoF24()

            ' The header receives only the bare file name, while ScriviFile below receives the
            ' full path.
            flusso.SetRecordTesta(valori.Intestazione_CodiceSiaMittente, impostazioniBancaPassiva.BankCode, dataCreazione, IO.Path.GetFileName(nomeFile), "", valori.Intestazione_CodiceSiaVeicolatore)

            delega = flusso.IstanziaNuovaDelega()

            ' Only the fiscal code, the name and the unique protocol are filled in; the other
            ' personal fields are passed as empty strings and Nothing.
            delega.SetDatiContribuente(codiceFiscaleContribuente,
                                       ragioneSocialeContribuente,
                                       "",
                                       "",
                                       "",
                                       "",
                                       "",
                                       Nothing, protocolloUnivoco)

            ' The payment date is written together with the domicile and the taxpayer details kept
            ' in valori.
            delega.SetDomicilioFiscaleAltriDati(valori.DomicilioFiscale_Comune,
                                                valori.DomicilioFiscale_Provincia,
                                                valori.DomicilioFiscale_Indirizzo,
                                                dataPagamento,
                                                valori.Contribuente_PeriodoImpostaAnnoSolare,
                                                valori.Contribuente_SecondoCodiceFiscale,
                                                valori.Contribuente_CodiceIdentificativo)


            rateazione = ""
            ' Resolves the period code into its type and first month, which choose the tax code
            ' and the instalment string below.
            p = ServiziStampeFiscali.GetPeriodo(liq.Periodo)

            ' Only the annual, quarterly and monthly types are handled; for any other type
            ' rateazione stays empty. An annual period uses "0101" followed by the year, and the
            ' other two types use "0000" followed by the year.
            Select Case p.TipoPeriodo
                Case VELLANIA.Ring.BO.EnumModalitaIVA.Annuale
                    tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.ImpostaSul
                    rateazione = "0101" & liq.Anno

                Case VELLANIA.Ring.BO.EnumModalitaIVA.Quadrimestrale
                    ' Start months 1, 4, 7 and 10 select the codes _1 to _4, so a period starting
                    ' in April maps to ImpostaSul_2.
                    Select Case p.MeseInizio
                        Case 1
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.ImpostaSul_1
                        Case 4
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.ImpostaSul_2
                        Case 7
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.ImpostaSul_3
                        Case 10
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.ImpostaSul_4
                    End Select
                    rateazione = "0000" & liq.Anno

                Case VELLANIA.Ring.BO.EnumModalitaIVA.Mensile
                    ' The start month maps one-to-one onto the code suffix; a period starting in
                    ' month 5 uses the _5 code.
                    Select Case p.MeseInizio
                        Case 1
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_1
                        Case 2
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_2
                        Case 3
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_3
                        Case 4
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_4
                        Case 5
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_5
                        Case 6
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_6
                        Case 7
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_7
                        Case 8
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_8
                        Case 9
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_9
                        Case 10
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_10
                        Case 11
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_11
                        Case 12
                            tributoDebitoCreditoVersato = ServiziF24Telematico.Tracciati.TributoSezioneErario.IVAVersataConDebitiDiCuiAlDLDeiASeguitoDenominatoDL_12
                    End Select
                    rateazione = "0000" & liq.Anno

            End Select


            ' The whole payable total goes on one erario line under the code chosen above; nothing
            ' from the credit side is placed in the delegation.
            delega.AddErario(tributoDebitoCreditoVersato, rateazione, liq.TotaleImpostaDebito, 0, "", "")


            ' Maps the settings enum onto the file-layout enum; validation has already rejected
            ' Nessuno.
            Select Case valori.Pagamento_Firmatario
                Case ValoriDefaultF24Telematico.EnFirmatario.SoloSigla
                    flagFirmatario = ServiziF24Telematico.Tracciati.FlagFirmatario.SoloSigla
                Case ValoriDefaultF24Telematico.EnFirmatario.SoloCF_o_Firma
                    flagFirmatario = ServiziF24Telematico.Tracciati.FlagFirmatario.SoloCF_o_Firma
            End Select

            Select Case valori.Pagamento_TitolarePagamento
                Case ValoriDefaultF24Telematico.EnTitolarePagamento.Contribuente
                    titolarePagamento = ServiziF24Telematico.Tracciati.TitolarePagamento.Contribuente
                Case ValoriDefaultF24Telematico.EnTitolarePagamento.Rappresentante
                    titolarePagamento = ServiziF24Telematico.Tracciati.TitolarePagamento.Rappresentante
            End Select
            ' Bank coordinates come from the house bank record loaded earlier, not from valori.
            delega.SetPagamento(impostazioniBancaPassiva.Branch, impostazioniBancaPassiva.AccNo, impostazioniBancaPassiva.ControlKey, flagFirmatario, valori.Pagamento_CodiceFiscaleTitolare, titolarePagamento)

            Select Case valori.AttestazionePagamento_DestinatarioStampa_Destinatario
                Case ValoriDefaultF24Telematico.EnDestinatarioStampa.Rappresentante
                    destinatarioStampa = ServiziF24Telematico.Tracciati.DestinatarioStampa.Rappresentante
                Case ValoriDefaultF24Telematico.EnDestinatarioStampa.TerzoIncaricato
                    destinatarioStampa = ServiziF24Telematico.Tracciati.DestinatarioStampa.TerzoIncaricato
            End Select


            delega.SetGestioneInvioAttestazionePagamento(valori.AttestazionePagamento_CodiceFiscaleMittente,
                                                              valori.AttestazionePagamento_AbiMittente,
                                                              valori.AttestazionePagamento_CabMittente,
                                                              "",
                                                              destinatarioStampa,
                                                              valori.AttestazionePagamento_DestinatarioStampa_Denominazione)

            ' Address details of the print recipient are written only for a third-party recipient;
            ' for Rappresentante, the denominazione passed above is all that is sent.
            If destinatarioStampa = ServiziF24Telematico.Tracciati.DestinatarioStampa.TerzoIncaricato Then
                delega.SetInformazioniAggiuntiveDestinatarioStampa(valori.AttestazionePagamento_DestinatarioStampa_CAP, valori.AttestazionePagamento_DestinatarioStampa_Comune, valori.AttestazionePagamento_DestinatarioStampa_Provincia, valori.AttestazionePagamento_DestinatarioStampa_Indirizzo)
            End If


            ' The delegation is fully built before it is attached, and the flow is then written in
            ' one step to the full path nomeFile.
            flusso.AddDelega(delega)

            flusso.ScriviFile(nomeFile)

        End Sub

    End Class



    ''' <summary>
    ''' Returns the plafond calculation basis for a new settlement. For a period starting in January
    ''' it comes from GetCreditoAnnoPrecedenteEDatiPlafond; the zero literals only fill the ByRef
    ''' credit and plafond slots, and their results are discarded. Otherwise the basis is inherited
    ''' from the previous stored settlement of the same year.
    ''' </summary>
    Friend Shared Function GetDataCalcoloPlafond(ByVal periodo As String, ByVal anno As Integer) As BO.LiquidazioneIVA.EnumDataCalcoloPlafond
        If IsPrimaLiquidazioneDellAnnoOAnnuale(periodo, anno) Then
            Dim dataCalcoloPlafond As EnumDataCalcoloPlafond = Nothing
            GetCreditoAnnoPrecedenteEDatiPlafond(anno, periodo, 0, 0, dataCalcoloPlafond)
            Return dataCalcoloPlafond

        Else
            ' When no previous settlement exists, GetLiquidazionePrecedente returns a
            ' LiquidazioneIvaSconosciuta, and that object's PlafondDataCalcolo is returned as it
            ' is.
            Return GetLiquidazionePrecedente(periodo, anno).PlafondDataCalcolo

        End If
    End Function

    ''' <summary>
    ''' Crea e popola una nuova liquidazione Iva.
    ''' </summary>
    ''' <param name="anno">L'anno</param>
    ''' <remarks>La liquidazione non viene salvata, l'utente può modificare alcuni dati e poi chiamare il metodo Save della classe.</remarks>
    Friend Shared Function GetLiquidazioneIva(ByVal periodo As String, ByVal anno As Integer, ByVal dataCalcoloPlafond As LiquidazioneIVA.EnumDataCalcoloPlafond, ByVal tipoData As BO.EnumTipoDataIVA) As LiquidazioneIVA
        Dim liqIva As New LiquidazioneIVA()
        Dim dtoDb As IList(Of DtoLiquidazioneIva)
        Dim registriAttivi As IList(Of RegistroIvaDefinizione)
        Dim daData As Date
        Dim aData As Date

        ' The period bounds are computed once and reused for the VAT query, the plafond totals,
        ' the plafond warning and the starting page.
        daData = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno)
        aData = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(periodo, anno)

        ' Anno and Periodo are set before FillCreditiPrecedentiPlafondIniziale because that method
        ' reads them back from liqIva.
        liqIva.Anno = anno
        liqIva.Periodo = periodo
        liqIva.TipoData = tipoData
        ' The rate is copied from parameters when the settlement is built, so later parameter
        ' changes do not alter a settlement already built.
        liqIva.PercInteresseTrimestrale = mdlMain.RingParams.LiquidazioneIVA.PercentualeInteressiTrimestrale

        ' Runs for both branches below, setting the carried-over credit and opening plafond before
        ' any amounts are filled.
        FillCreditiPrecedentiPlafondIniziale(liqIva, anno)

        ' An annual settlement is rebuilt from the stored sub-annual ones, so no document query or
        ' plafond calculation runs for it, and dataCalcoloPlafond is not used.
        If ServiziStampeFiscali.GetPeriodo(periodo).TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            FillLiquidazioneAnnualeEDatiPlafond(liqIva, anno)

        Else
            ' Registers are fetched first because they both filter the query and classify
            ' reverse-charge rows in FillLiquidazione.
            registriAttivi = GetRegistriAttivi(periodo, anno)

            dtoDb = DAL.LiquidazioneIvaDM.GetCalcoloLiquidazione(daData, aData, mdlMain.RingParams.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva, registriAttivi, tipoData)
            FillLiquidazione(liqIva, dtoDb, registriAttivi)

            ' Plafond totals and warnings use the same date range as the VAT query.
            FillPlafond(liqIva, daData, aData, dataCalcoloPlafond)
            SetAvvisiPlafond(liqIva, daData, aData)

        End If
        ' Computed last in both branches, from the period start date.
        liqIva.PaginaIniziale = GetPaginaIniziale(daData, periodo)

        Return liqIva
    End Function

    ''' <summary>
    ''' Cerca e ritorna i registri attivi in uso per il periodo Iva.
    ''' </summary>
    ''' <remarks>Se il periodo è "Annuale" non ha importanza la data di fine periodo, perchè la liquidazione annuale andrà a considerare tutte le serie non obsolete.</remarks>
    Private Shared Function GetRegistriAttivi(ByVal periodo As String, ByVal anno As Integer) As IList(Of RegistroIvaDefinizione)
        Dim registriAttivi As IList(Of RegistroIvaDefinizione)
        Dim periodoIva As PeriodoIva

        periodoIva = ServiziStampeFiscali.GetPeriodo(periodo)
        ' For a non-annual period only the registers printable for that year and period are
        ' returned, so other registers take no part in the query or in the reverse-charge lookup.
        If periodoIva.TipoPeriodo = BO.EnumModalitaIVA.Annuale Then
            registriAttivi = ServiziRegistroIvaDefinizione.GetAllNonObsoleti()

        Else
            registriAttivi = ServiziRegistroIvaDefinizione.GetStampabiliPerPeriodo(anno, periodoIva)

        End If

        Return registriAttivi
    End Function

    ''' <summary>
    ''' Riempie i dati della liquidazione iva passata con i dati del dto.
    ''' </summary>
    ''' <param name="liqIva">liquidazione iva</param>
    ''' <param name="dto">dati provenienti dal database</param>
    Private Shared Sub FillLiquidazione(ByVal liqIva As LiquidazioneIVA, ByVal dto As IList(Of DtoLiquidazioneIva), ByVal registriAttivi As IList(Of RegistroIvaDefinizione))
        Dim debito As Decimal
        Dim credito As Decimal

        ' liqIva arrives freshly created from GetLiquidazioneIva, so every bucket starts at zero,
        ' and each row adds to exactly one debit/credit pair.
        For Each d As DtoLiquidazioneIva In dto
            debito = d.Debit
            ' For reverse-charge purchases the deductible part of the credit is used instead of
            ' the full credit.
            If d.AcqstnRvrs Then
                credito = d.CreditoDeducibile
            Else
                credito = d.Credit
            End If

            ' Rows with both sides zero are skipped, so they add nothing and raise no
            ' reverse-charge warning.
            If credito <> 0 Or debito <> 0 Then
                Select Case d.Category
                    Case DtoLiquidazioneIva.EnumCategoriaIva.Acquisto
                        ' Rows with SourceLine -7 go to the deferred buckets ahead of every other
                        ' test, so they never reach the reverse-charge or corrispettivi branches.
                        If d.SourceLine = -7 Then
                            liqIva.IvaAcquistiDifferitaDebito += debito
                            liqIva.IvaAcquistiDifferitaCredito += credito
                        Else
                            If d.AcqstnRvrs Then
                                'Registrazioni reverse charge
                                Dim registriReverseCharge As IEnumerable(Of RegistroIvaDefinizione)
                                ' Collects every active register whose series list contains the
                                ' row's series; a register listing that series more than once
                                ' appears more than once.
                                registriReverseCharge = From DefReg In registriAttivi From Series In DefReg.Series Where (Series.Serie = d.Series) Select DefReg

                                ' When several registers match, the category of the first one
                                ' decides the bucket.
                                If registriReverseCharge.Any Then
                                    Select Case registriReverseCharge.ElementAtOrDefault(0).CategoriaReverseChargeLiquidazioneIva
                                        Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.AutofattureCee
                                            liqIva.IvaAutofattureCeeDebito += debito
                                            liqIva.IvaAutofattureCeeCredito += credito

                                        Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Autofatture
                                            liqIva.IvaAutofattureDebito += debito
                                            liqIva.IvaAutofattureCredito += credito

                                        Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.Art74
                                            liqIva.IvaArt74Debito += debito
                                            liqIva.IvaArt74Credito += credito

                                        Case RegistroIvaDefinizione.EnumCategoriaReverseChargeLiquidazioneIva.ReverseCharge
                                            liqIva.IvaReverseChargeDebito += debito
                                            liqIva.IvaReverseChargeCredito += credito

                                        ' An unset category falls back to the CEE self-invoice
                                        ' bucket and appends a warning naming the series and the
                                        ' register description.
                                        Case Else
                                            liqIva.IvaAutofattureCeeDebito += debito
                                            liqIva.IvaAutofattureCeeCredito += credito
                                            liqIva.Avvisi &= String.Format("La serie {0} contiene registrazioni reverse charge ma è definita nel registro '{1}' in cui la categoria reverse charge non è stata specificata. ", d.Series, registriReverseCharge.ElementAtOrDefault(0).Descrizione) & _
                                                             "L'importo verrà classificato come transazioni UE." & vbCrLf
                                    End Select

                                Else
                                    ' A series outside every active register also falls back to
                                    ' the CEE bucket with its own warning. Warnings are appended
                                    ' per row, so the same series can be reported more than once.
                                    liqIva.IvaAutofattureCeeDebito += debito
                                    liqIva.IvaAutofattureCeeCredito += credito
                                    liqIva.Avvisi &= String.Format("La serie {0} contiene registrazioni reverse charge ma non è definita in nessun registro IVA. ", d.Series) & _
                                                     "L'importo verrà classificato come transazioni UE." & vbCrLf

                                End If

                            Else
                                liqIva.IvaAcquistiDebito += debito
                                liqIva.IvaAcquistiCredito += credito

                            End If
                        End If

                    Case DtoLiquidazioneIva.EnumCategoriaIva.Vendita
                        If d.SourceLine = -7 Then
                            liqIva.IvaVenditeDifferitaDebito += debito
                            liqIva.IvaVenditeDifferitaCredito += credito
                        Else
                            ' Corrispettivi take priority over split payment, so a row carrying
                            ' both flags goes to corrispettivi.
                            If d.Corisptivi Then
                                liqIva.IvaCorrispettiviDebito += debito
                                liqIva.IvaCorrispettiviCredito += credito
                            Else
                                liqIva.IvaVenditeDebito += debito
                                ' For split-payment sales, the debit still counts as sales VAT
                                ' while the credit is kept apart in ScissionePagamentiCredito.
                                If d.SplitPayment Then
                                    liqIva.ScissionePagamentiCredito += credito
                                Else
                                    liqIva.IvaVenditeCredito += credito
                                End If
                            End If
                        End If
                End Select
            End If

        Next

        'Se vendite < acquisti la differenza verrà riportata in debito
        'se vendite > acquisti la differenza verrà riportata in credito
        FillDebitoCredito(liqIva, False)
        ' Split payment is not netted; it is negated after the other pairs are netted, so a
        ' collected credit of 50 is stored as -50.
        liqIva.ScissionePagamentiCredito = -1 * liqIva.ScissionePagamentiCredito

    End Sub

    ''' <summary>
    ''' Nets only the five sales and purchase pairs; the reverse-charge, self-invoice and Art74
    ''' pairs and split payment keep both sides. swap False is used for amounts read from postings,
    ''' and True when re-netting stored settlements.
    ''' </summary>
    Private Shared Sub FillDebitoCredito(ByVal liqIva As LiquidazioneIVA, ByVal swap As Boolean)
        SetDebitoCredito(liqIva.IvaVenditeDifferitaDebito, liqIva.IvaVenditeDifferitaCredito, swap)
        SetDebitoCredito(liqIva.IvaCorrispettiviDebito, liqIva.IvaCorrispettiviCredito, swap)
        SetDebitoCredito(liqIva.IvaVenditeDebito, liqIva.IvaVenditeCredito, swap)

        SetDebitoCredito(liqIva.IvaAcquistiDifferitaDebito, liqIva.IvaAcquistiDifferitaCredito, swap)
        SetDebitoCredito(liqIva.IvaAcquistiDebito, liqIva.IvaAcquistiCredito, swap)

    End Sub

    ''' <summary>
    ''' Builds the annual settlement by summing the year's stored non-annual settlements, then
    ''' re-nets the pairs with swap True so each pair keeps the side it had in the stored
    ''' settlements. PlafondIniziale and AnnoPrecedenteCredito are left as
    ''' FillCreditiPrecedentiPlafondIniziale set them.
    ''' </summary>
    Private Shared Sub FillLiquidazioneAnnualeEDatiPlafond(ByVal liqIva As LiquidazioneIVA, ByVal anno As Integer)
        Dim liquidazioniDb As IList(Of LiquidazioneIVA)
        Dim liquidazioniDbMensili As List(Of LiquidazioneIVA)

        ' Any annual settlement returned for the year is dropped by the filter below, so
        ' rebuilding it does not count it twice.
        liquidazioniDb = DAL.LiquidazioneIvaDM.GetByAnno(anno)
        'considera le liquidazioni mensili, poichè quella annuale non ha senso farla se ce ne sono altre
        liquidazioniDbMensili = liquidazioniDb.Where(Function(l) ServiziStampeFiscali.GetPeriodo(l.Periodo).TipoPeriodo <> BO.EnumModalitaIVA.Annuale).ToList()

        ' Sum over an empty list gives zero, so with no stored sub-annual settlement every bucket
        ' stays at zero.
        liqIva.IvaVenditeDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaVenditeDebito)
        liqIva.IvaVenditeCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaVenditeCredito)
        liqIva.ScissionePagamentiCredito = liquidazioniDbMensili.Sum(Function(l) l.ScissionePagamentiCredito)
        liqIva.IvaVenditeDifferitaDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaVenditeDifferitaDebito)
        liqIva.IvaVenditeDifferitaCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaVenditeDifferitaCredito)
        liqIva.IvaCorrispettiviDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaCorrispettiviDebito)
        liqIva.IvaCorrispettiviCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaCorrispettiviCredito)
        liqIva.IvaAcquistiDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaAcquistiDebito)
        liqIva.IvaAcquistiCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaAcquistiCredito)
        liqIva.IvaAcquistiDifferitaDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaAcquistiDifferitaDebito)
        liqIva.IvaAcquistiDifferitaCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaAcquistiDifferitaCredito)
        liqIva.IvaAutofattureCeeDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaAutofattureCeeDebito)
        liqIva.IvaAutofattureCeeCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaAutofattureCeeCredito)
        liqIva.IvaAutofattureDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaAutofattureDebito)
        liqIva.IvaAutofattureCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaAutofattureCredito)
        liqIva.IvaArt74Debito = liquidazioniDbMensili.Sum(Function(l) l.IvaArt74Debito)
        liqIva.IvaArt74Credito = liquidazioniDbMensili.Sum(Function(l) l.IvaArt74Credito)
        liqIva.IvaReverseChargeDebito = liquidazioniDbMensili.Sum(Function(l) l.IvaReverseChargeDebito)
        liqIva.IvaReverseChargeCredito = liquidazioniDbMensili.Sum(Function(l) l.IvaReverseChargeCredito)
        ' Example: purchase pairs summing to debit 100 and credit 40 net to debit 0, credit 60,
        ' and the swap turns that into debit 60, credit 0.
        FillDebitoCredito(liqIva, True)

        liqIva.ErroreMesePrecedenteDebito = liquidazioniDbMensili.Sum(Function(l) l.ErroreMesePrecedenteDebito)
        liqIva.ErroreMesePrecedenteCredito = liquidazioniDbMensili.Sum(Function(l) l.ErroreMesePrecedenteCredito)
        SetDebitoCredito(liqIva.ErroreMesePrecedenteDebito, liqIva.ErroreMesePrecedenteCredito, True)

        ' These three amounts are one-sided and are summed without netting.
        liqIva.NonPagatoMesePrecedenteDebito = liquidazioniDbMensili.Sum(Function(l) l.NonPagatoMesePrecedenteDebito)
        liqIva.AccontoVersatoCredito = liquidazioniDbMensili.Sum(Function(l) l.AccontoVersatoCredito)
        liqIva.RimborsoCompensazioneDebito = liquidazioniDbMensili.Sum(Function(l) l.RimborsoCompensazioneDebito)

        liqIva.VariazioniDebito = liquidazioniDbMensili.Sum(Function(l) l.VariazioniDebito)
        liqIva.VariazioniCredito = liquidazioniDbMensili.Sum(Function(l) l.VariazioniCredito)
        SetDebitoCredito(liqIva.VariazioniDebito, liqIva.VariazioniCredito, True)

        ' The plafond purchase values are plain sums over the periods; the residual plafond is not
        ' computed here.
        liqIva.PlafondValoreAcquisti = liquidazioniDbMensili.Sum(Function(l) l.PlafondValoreAcquisti)
        liqIva.PlafondValoreAcquistiGruppoIva1 = liquidazioniDbMensili.Sum(Function(l) l.PlafondValoreAcquistiGruppoIva1)
        liqIva.PlafondValoreAcquistiGruppoIva2 = liquidazioniDbMensili.Sum(Function(l) l.PlafondValoreAcquistiGruppoIva2)

    End Sub

    ''' <summary>
    ''' Nets a pair into one side holding the absolute value of credito - debito. Without swap, a
    ''' larger credit ends up in debito and a larger debit in credito: debito 20, credito 120 gives
    ''' debito 100, credito 0, and equal amounts give 0 on both sides. With doSwap the result is
    ''' exchanged, so the larger side stays where it was: debito 100, credito 40 gives debito 60,
    ''' credito 0. Both arguments are written back through ByRef.
    ''' </summary>
    Private Shared Sub SetDebitoCredito(ByRef debito As Decimal, ByRef credito As Decimal, ByVal doSwap As Boolean)
        Dim d As Decimal
        Dim totaleAbs As Decimal

        d = credito - debito
        totaleAbs = Math.Abs(d)
        If d > 0 Then
            debito = totaleAbs
            credito = 0
        Else
            debito = 0
            credito = totaleAbs
        End If

        If doSwap Then
            Swap(debito, credito)
        End If

    End Sub

    Private Shared Sub Swap(ByRef v1 As Decimal, ByRef v2 As Decimal)
        Dim tmp As Decimal

        tmp = v1
        v1 = v2
        v2 = tmp
    End Sub

    ''' <summary>
    ''' Sets the carried-over credit and the opening plafond: from
    ''' GetCreditoAnnoPrecedenteEDatiPlafond for a period starting in January, otherwise from the
    ''' previous stored settlement.
    ''' </summary>
    Private Shared Sub FillCreditiPrecedentiPlafondIniziale(ByVal liqIva As LiquidazioneIVA, ByVal anno As Integer)
        Dim p As LiquidazioneIVA

        ' Properties passed ByRef are written back by Visual Basic after the call, so
        ' AnnoPrecedenteCredito and PlafondIniziale receive the values, while Nothing in the last
        ' slot discards the calculation basis.
        If IsPrimaLiquidazioneDellAnnoOAnnuale(liqIva.Periodo, anno) Then
            'Serve per il credito anno precedente oltre che per il mese precedente.
            GetCreditoAnnoPrecedenteEDatiPlafond(liqIva.Anno, liqIva.Periodo, liqIva.AnnoPrecedenteCredito, liqIva.PlafondIniziale, Nothing)

        Else
            p = GetLiquidazionePrecedente(liqIva.Periodo, liqIva.Anno)
            ' MesePrecedenteCredito takes the previous settlement's final credit, and the opening
            ' plafond continues from its residual; when no previous settlement is found, both keep
            ' their initial values.
            If Not TypeOf p Is LiquidazioneIvaSconosciuta Then
                liqIva.MesePrecedenteCredito = p.TotaleImpostaCredito
                liqIva.PlafondIniziale = p.PlafondResiduo
            End If

        End If
    End Sub

    ''' <summary>
    ''' Gives the first page number for printing. Numbering restarts at 1 for a non-annual period
    ''' starting in January. Otherwise it continues after the last stored settlement's PaginaFinale,
    ''' so a last final page of 37 gives 38. With no stored settlement at all, it continues from the
    ''' UltimaPaginaPrecedente parameter.
    ''' </summary>
    Private Shared Function GetPaginaIniziale(ByVal dataInizialePeriodoStampa As Date, ByVal codicePeriodo As String) As Integer
        Dim pagina As Integer
        Dim tipoPeriodo As EnumModalitaIVA = ServiziStampeFiscali.GetPeriodo(codicePeriodo).TipoPeriodo

        If dataInizialePeriodoStampa.Month = 1 AndAlso tipoPeriodo <> EnumModalitaIVA.Annuale Then
            pagina = 1
        Else
            Dim lastLiquidazione As LiquidazioneIVA
            lastLiquidazione = GetLast()
            If TypeOf lastLiquidazione Is LiquidazioneIvaSconosciuta Then
                pagina = mdlMain.RingParams.LiquidazioneIVA.UltimaPaginaPrecedente + 1

            Else
                ' For the annual settlement, the last settlement of the period's start year is
                ' used instead of the overall last one.
                If tipoPeriodo = EnumModalitaIVA.Annuale Then
                    lastLiquidazione = GetLastByAnno(dataInizialePeriodoStampa.Year)
                End If
                'next page == last page + 1
                pagina = lastLiquidazione.PaginaFinale + 1

            End If

        End If
        Return pagina

    End Function

    ''' <summary>
    ''' Builds the printable settlement report from the VAT summary dataset for the date range and
    ''' active registers, plus one report parameter per settlement field. Each parameter name refers
    ''' to a parameter defined in rptLiquidazioneIVA.
    ''' </summary>
    Public Shared Function GetReport(ByVal liqIva As BO.LiquidazioneIVA, ByVal daData As Date, ByVal aData As Date, ByVal nomePeriodo As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim adminInfo As SAPbobsCOM.AdminInfo
        Dim rpt As rptLiquidazioneIVA
        Dim registriIvaAttivi As IList(Of RegistroIvaDefinizione)

        adminInfo = mdlMain.Company.GetCompanyService().GetAdminInfo()
        ' Uses the same register selection as GetLiquidazioneIva, so the printed summary covers
        ' the registers the amounts were computed from.
        registriIvaAttivi = GetRegistriAttivi(liqIva.Periodo, liqIva.Anno)

        rpt = New rptLiquidazioneIVA
        ' The register-split flag passed here is the same one that decides below whether the
        ' register group sections are hidden.
        rpt.SetDataSource(DAL.LiquidazioneIvaDM.RiepilogoIva.GetDataSetRiepilogoIva(daData, aData, mdlMain.RingParams.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva, mdlMain.RingParams.LiquidazioneIVA.SuddividiRiepilogoPerRegistro, mdlMain.RingParams.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni, mdlMain.RingParams.LiquidazioneIVA.StampaSoloCodiciIvaAttivi, False, liqIva.TipoData, registriIvaAttivi))

        If Not mdlMain.RingParams.LiquidazioneIVA.SuddividiRiepilogoPerRegistro Then
            'Nascondo le Section relative ai registri, che creerebbero riepiloghi divisi per registro e non per tutta la liquidazione.
            For Each area As CrystalDecisions.CrystalReports.Engine.Area In rpt.ReportDefinition.Areas
                ' Only group header and footer areas are inspected. The inner Exit For stops at
                ' the first matching section of an area, and the outer loop goes on so the other
                ' register area is hidden too.
                If area.Kind = CrystalDecisions.Shared.AreaSectionKind.GroupHeader OrElse area.Kind = CrystalDecisions.Shared.AreaSectionKind.GroupFooter Then
                    For Each sez As CrystalDecisions.CrystalReports.Engine.Section In area.Sections
                        If sez.Name = rpt.ghNomeRegistroIva.Name OrElse sez.Name = rpt.gfNomeRegistroIva.Name Then
                            area.AreaFormat.EnableHideForDrillDown = True
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        rpt.SetParameterValue("CompanyName", adminInfo.CompanyName)
        rpt.SetParameterValue("CompanyAddress", adminInfo.Address)
        rpt.SetParameterValue("PartitaIVA", adminInfo.FederalTaxID)
        rpt.SetParameterValue("CodiceFiscale", adminInfo.FederalTaxID2)
        rpt.SetParameterValue("DataDa", daData)
        rpt.SetParameterValue("DataA", aData)
        ' Anno is the start date's year, passed as text.
        rpt.SetParameterValue("Anno", daData.ToString("yyyy"))
        rpt.SetParameterValue("NomePeriodo", nomePeriodo)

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
        ' A missing payment date is passed as an empty string, so the DataPagamento parameter
        ' receives either a date or text.
        If liqIva.DataPagamento.HasValue Then
            rpt.SetParameterValue("DataPagamento", liqIva.DataPagamento)
        Else
            rpt.SetParameterValue("DataPagamento", "")
        End If
        rpt.SetParameterValue("MotivoPagamento", liqIva.MotivoPagamento)
        rpt.SetParameterValue("UfficioImposte", liqIva.UfficioImposte)
        rpt.SetParameterValue("ModalitaPagamento", liqIva.ModalitaPagamento)
        rpt.SetParameterValue("PlafondIniziale", liqIva.PlafondIniziale)
        rpt.SetParameterValue("PlafondValoreAcquisti", liqIva.PlafondValoreAcquisti)

        ' Group descriptions come from the first two entries of ServiziPlafond.GruppiIva, the same
        ' positions FillPlafond uses to split the purchase values.
        rpt.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva1", ServiziPlafond.GruppiIva(0).Descrizione)
        rpt.SetParameterValue("PlafondValoreAcquistiGruppoIva1", liqIva.PlafondValoreAcquistiGruppoIva1)
        rpt.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva2", ServiziPlafond.GruppiIva(1).Descrizione)
        rpt.SetParameterValue("PlafondValoreAcquistiGruppoIva2", liqIva.PlafondValoreAcquistiGruppoIva2)

        rpt.SetParameterValue("PlafondResiduo", liqIva.PlafondResiduo)
        rpt.SetParameterValue("PaginaIniziale", liqIva.PaginaIniziale)

        Return rpt
    End Function

    ''' <summary>
    ''' Stores the final page once the report's page count is known: PaginaFinale = totalePagine +
    ''' PaginaIniziale - 1, so start page 38 and 5 pages give 42. The value is set on liqIva and
    ''' written to U_PaginaFine of the stored record whose Code is liqIva.Id, so the next
    ''' GetPaginaIniziale continues from it.
    ''' </summary>
    Public Shared Sub AggiornaPaginaFinale(ByVal liqIva As LiquidazioneIVA, ByVal totalePagine As Integer)
        liqIva.PaginaFinale = totalePagine + liqIva.PaginaIniziale - 1

        Dim generalService As SAPbobsCOM.GeneralService
        Dim gd As SAPbobsCOM.GeneralData
        Dim oParams As SAPbobsCOM.GeneralDataParams

        generalService = mdlMain.Company.GetCompanyService.GetGeneralService("BRABENEX_LiqIva")
        'imposto filtro 
        oParams = CType(generalService.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralDataParams), SAPbobsCOM.GeneralDataParams)
        oParams.SetProperty("Code", liqIva.Id)

        ' The record is looked up by Id, so the settlement is expected to be saved already; Update
        ' then persists the changed page field.
        gd = generalService.GetByParams(oParams)
        gd.SetProperty("U_PaginaFine", liqIva.PaginaFinale)

        generalService.Update(gd)
    End Sub

    ''' <summary>
    ''' Asks PlafondDM for the taxable amount per plafond VAT group in the range. The total is the
    ''' sum over all returned rows, while each group field takes the row matching the first or
    ''' second entry of GruppiIva, or the default value when no row matches.
    ''' </summary>
    Private Shared Sub FillPlafond(ByVal liqIva As LiquidazioneIVA, ByVal dataInizio As Date, ByVal dataFine As Date, ByVal dataCalcoloPlafond As BO.LiquidazioneIVA.EnumDataCalcoloPlafond)
        Dim imponibile As IList(Of DtoPlafond)

        imponibile = PlafondDM.GetImponibilePerGruppo(dataInizio, dataFine, ServiziPlafond.GruppiIva.ToArray(), dataCalcoloPlafond)

        liqIva.PlafondValoreAcquisti = imponibile.Select(Function(p) p.Imponibile).Sum()
        liqIva.PlafondValoreAcquistiGruppoIva1 = imponibile.Where(Function(p) p.CodiceGruppoIva = ServiziPlafond.GruppiIva(0).Codice).Select(Function(p) p.Imponibile).FirstOrDefault()
        liqIva.PlafondValoreAcquistiGruppoIva2 = imponibile.Where(Function(p) p.CodiceGruppoIva = ServiziPlafond.GruppiIva(1).Codice).Select(Function(p) p.Imponibile).FirstOrDefault()
    End Sub

    Private Shared Sub SetAvvisiPlafond(ByVal liqIva As LiquidazioneIVA, ByVal dataInizio As Date, ByVal dataFine As Date)
        If PlafondDM.EsistonoDocumentiConDataPrecedente(dataInizio, dataFine, ServiziPlafond.GruppiIva.ToArray()) Then
            ' The period start is formatted with the current culture's short date pattern.
            liqIva.Avvisi &= "Plafond: esistono documenti registrati nel periodo in esame la cui data documento è antecedente al " & dataInizio.ToString("d") & "." & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' True when the period starts in January; FillCreditiPrecedentiPlafondIniziale and
    ''' GetDataCalcoloPlafond use it to choose between year-start values and the previous
    ''' settlement.
    ''' </summary>
    Private Shared Function IsPrimaLiquidazioneDellAnnoOAnnuale(ByVal periodo As String, ByVal anno As Integer) As Boolean
        Return ServiziStampeFiscali.GetDataInizialePeriodoByAnno(periodo, anno).Month = 1
    End Function

    ''' <summary>
    ''' Ritorna la liquidazione precedente della liquidazione avente i parametri passati.
    ''' </summary>
    ''' <remarks>Se non esiste, viene ritornata una istanza di LiquidazioneIvaSconosciuta.</remarks>
    Private Shared Function GetLiquidazionePrecedente(ByVal periodo As String, ByVal anno As Integer, Optional ByVal meseInizioPeriodoDichiarazione As Integer = 1) As LiquidazioneIVA
        Dim codPeriodoPrecedente As String
        Dim liqPrecedente As LiquidazioneIVA

        codPeriodoPrecedente = ""
        ' An ApplicationException from GetPeriodoPrecedente is taken to mean there is no previous
        ' period; any other exception propagates unchanged.
        Try
            codPeriodoPrecedente = ServiziStampeFiscali.GetPeriodoPrecedente(periodo, anno, meseInizioPeriodoDichiarazione)

        Catch ex As ApplicationException
            'codPeriodoPrecedente manterrà il valore iniziale: ""
        Catch ex As Exception
            Throw
        End Try

        If codPeriodoPrecedente <> "" Then
            ' The previous settlement is searched in the same year that was passed in; both
            ' callers here rely on the default start month of 1.
            liqPrecedente = DAL.LiquidazioneIvaDM.GetByKey(anno, codPeriodoPrecedente)
        Else
            liqPrecedente = New LiquidazioneIvaSconosciuta()
        End If

        Return liqPrecedente

    End Function

    Public Shared Function GetByKey(ByVal anno As Integer, ByVal periodo As String) As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetByKey(anno, periodo)
    End Function

    Public Shared Function GetLast() As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetLast()
    End Function

    Public Shared Function GetLastByAnno(ByVal anno As Integer) As LiquidazioneIVA
        Return DAL.LiquidazioneIvaDM.GetLast(anno)
    End Function

    ''' <summary>
    ''' Decides whether a stored settlement may be changed or deleted. Annual ones always may;
    ''' otherwise only the most recent settlement may, or any settlement when none is stored. For
    ''' example, once a later period has been saved, an earlier monthly settlement returns False.
    ''' </summary>
    Public Shared Function IsEliminabileModificabile(ByVal e As LiquidazioneIVA) As Boolean
        Dim lastLiq As LiquidazioneIVA

        If ServiziStampeFiscali.GetPeriodo(e.Periodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            Return True
        End If

        lastLiq = GetLast()
        If TypeOf lastLiq Is LiquidazioneIvaSconosciuta Then
            Return True
        End If


        Dim codicePeriodoLast As String = lastLiq.Periodo
        Dim annoLast As Integer = lastLiq.Anno

        ' Period code and year must both match, since the same period code recurs every year.
        If e.Periodo = codicePeriodoLast AndAlso e.Anno = annoLast Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Supplies the carried-over credit, opening plafond and plafond calculation basis for a
    ''' settlement that starts the year. A non-annual period takes credit and plafond from
    ''' parameters and resets the basis. An annual period copies all three from the year's first
    ''' settlement of the configured mode, and falls back to the parameters when that settlement is
    ''' not stored.
    ''' </summary>
    Private Shared Sub GetCreditoAnnoPrecedenteEDatiPlafond(ByVal anno As Integer,
                                                            ByVal codicePeriodo As String,
                                                            ByRef credito As Decimal,
                                                            ByRef plafondIniziale As Decimal,
                                                            ByRef dataCalcoloPlafond As BO.LiquidazioneIVA.EnumDataCalcoloPlafond)

        If ServiziStampeFiscali.GetPeriodo(codicePeriodo).TipoPeriodo = EnumModalitaIVA.Annuale Then
            'Annuale: prende il credito iniziale dalla prima liquidazione
            Dim codicePeriodoPrimaLiquidazione As String
            ' The first period of the configured VAT mode identifies the settlement whose opening
            ' values the annual settlement reuses.
            codicePeriodoPrimaLiquidazione = ServiziStampeFiscali.GetPrimoPeriodo(mdlMain.RingParams.LiquidazioneIVA.Modalita).CodPeriodo
            Dim liqiva As BO.LiquidazioneIVA = GetByKey(anno, codicePeriodoPrimaLiquidazione)

            If TypeOf liqiva Is BO.LiquidazioneIvaSconosciuta Then
                'il credit e plafond iniziali impostati in Impostazione produzione, verranno impostati in prima liquidazione
                credito = mdlMain.RingParams.LiquidazioneIVA.CreditoAnnoPrecedente
                plafondIniziale = mdlMain.RingParams.Plafond.PlafondIniziale
                ' Assigning Nothing sets the enum to its default value.
                dataCalcoloPlafond = Nothing
            Else
                credito = liqiva.AnnoPrecedenteCredito
                plafondIniziale = liqiva.PlafondIniziale
                dataCalcoloPlafond = liqiva.PlafondDataCalcolo
            End If
        Else
            credito = mdlMain.RingParams.LiquidazioneIVA.CreditoAnnoPrecedente
            plafondIniziale = mdlMain.RingParams.Plafond.PlafondIniziale
            dataCalcoloPlafond = Nothing
        End If

    End Sub

End Class
