' Builds a fixed-width text file for an Intrastat declaration of sales (C) or purchases (A) and
' writes it to disk as ASCII. A caller first runs InizializzaDichiarazione, which stores the
' header data and empties the record list, counters and totals. The Aggiungi methods then each
' validate one operation, fill a nested record class made of padded fields, and append the common
' prefix plus that record as one line. Each section keeps its own line counter and euro total,
' which Salva copies into the frontespizio written ahead of all detail lines. Only the Aggiungi
' methods matching the initialised summary type are accepted.
Imports System.Globalization
Imports PRINOFEN.Common.AppFX.Utils

Namespace Servizi.ComunicazioniElettroniche
    ''' <summary>
    ''' Servizio per la generazione della dichiarazione intrastat in formato elettronico specifico
    ''' </summary>
    Public Class ServiziDichiarazioneIntrastat

#Region "Enum"

        ''' <summary>
        ''' Its numeric values are never written. EnTipoRiepilogoToString turns C_Vendite into "C"
        ''' and A_Acquisti into "A" for the frontespizio. ValidaTipoRiepilogo compares the stored
        ''' value against it, so that only the sales or only the purchase Aggiungi methods are
        ''' accepted after initialisation.
        ''' </summary>
        Public Enum EnTipoRiepilogo
            C_Vendite = 1
            A_Acquisti = 2
        End Enum

        ''' <summary>
        ''' Salva writes the chosen member through CInt into a one-digit numeric field of the
        ''' frontespizio, so 0, 8 or 9 appear as that digit. No other value is validated on the way
        ''' in.
        ''' </summary>
        Public Enum EnContenutoElenchi
            Operazioni_riferite_al_mensile_o_trimestre_completo = 0
            Cambio_periodicita_Operazioni_riepilogate_elenco_trimestrale_riferte_solo_al_primo_mese = 8
            Cambio_periodicita_Operazioni_riepilogate_elenco_trimestrale_riferte_a_primo_e_secondo_mese = 9
        End Enum

        ''' <summary>
        ''' Like EnContenutoElenchi, this is written as its numeric value in a one-digit
        ''' frontespizio field: 0, 7, 8 or 9. Values 1 to 6 have no member here.
        ''' </summary>
        Public Enum EnCasiParticolari
            Nessun_caso_particolare = 0
            Primo_elenco_presentato = 7
            Cessazione_attivita_o_variazione_partita_IVA = 8
            Primo_elenco_presentato_dopo_cessazione_attivita_o_variazione_partita_IVA = 9
        End Enum

        ''' <summary>
        ''' AggiungiCessioneCallOffStock rejects None and writes the member as its digit, 1 to 3, in
        ''' a one-character text field. Only member 3 allows the new destination state and VAT code
        ''' to be filled; for 1 and 2 they must be left blank.
        ''' </summary>
        Public Enum EnTipoOperazione
            None
            Trasferimento_beni = 1
            Cancellazione_precedente_trasferimento_beni = 2
            Trasferimento_beni_spediti_ad_altro_soggetto = 3
        End Enum

        ''' <summary>
        ''' Written through CInt into the one-digit numeric field of monthly section 1 records, so
        ''' Stradale writes 3. None (0) is rejected on monthly declarations. The value 6 has no
        ''' member.
        ''' </summary>
        Public Enum EnModoTrasporto
            None
            Marittimo = 1
            Ferroviario = 2
            Stradale = 3
            Aereo = 4
            Spedizioni_postali = 5
            Installazioni_fisse_di_trasporto = 7
            Per_vie_d_acqua = 8
            Propulsione_propria = 9
        End Enum

        ''' <summary>
        ''' Mapped to a single letter by EnCondizioniConsegnaToString. None maps to an empty string,
        ''' which CampoTipoX pads to one space. The goods methods reject None on monthly
        ''' declarations before the mapping is reached.
        ''' </summary>
        Public Enum EnCondizioniConsegna
            None
            E_EXW = 1
            F_FCA_FAS_FOB = 2
            C_CFR_CIF_CPT_CIP = 3
            D_DAF_DES_DEQ_DDU_DDP = 4
        End Enum

        ''' <summary>
        ''' Mapped to "I" or "R" by EnModalitaErogazioneToString. None becomes a blank character.
        ''' The service validators accept None only below their 2015 threshold.
        ''' </summary>
        Public Enum EnModalitaErogazione
            None
            I_Servizio_erogato_in_unica_soluzione = 1
            R_Servizio_erogato_a_piu_riprese = 2
        End Enum

        ''' <summary>
        ''' Mapped to "B", "A" or "X" by EnModalitaIncassoToString, with None written as a single
        ''' space. The service validators require a non-None value from their 2015 threshold onward.
        ''' </summary>
        Public Enum EnModalitaIncasso
            None
            B_Bonifico = 1
            A_Accredito = 2
            X_Altro = 3
        End Enum

#End Region

#Region "Dichiarazione"

        ''' <summary>
        ''' Header state filled only by InizializzaDichiarazione. Every field starts as Nothing, so
        ''' an Aggiungi or Salva call made before initialisation fails at the first .Value read of
        ''' these fields with InvalidOperationException. ValidaTipoRiepilogo and the first line of
        ''' Salva are the reads that fail first.
        ''' </summary>
        Private _TipoRiepilogo As EnTipoRiepilogo? = Nothing
        Private _Anno As Integer? = Nothing
        ''' <summary>
        ''' After initialisation exactly one of _Mese and _Trimestre holds a value. The test _Mese
        ''' IsNot Nothing is used throughout to mean a monthly declaration. On a monthly
        ''' declaration, section 1 and section 2 records emit their statistical fields and the goods
        ''' methods demand them.
        ''' </summary>
        Private _Mese As Integer? = Nothing
        Private _Trimestre As Integer? = Nothing
        Private _PartitaIvaSoggettoObbligato As Long? = Nothing
        Private _ContenutoElenchi As EnContenutoElenchi? = Nothing
        Private _CasiParticolari As EnCasiParticolari? = Nothing
        Private _PartitaIvaSoggettoDelegato As Long? = Nothing
        Private _PartitaIvaPresentatore As Long? = Nothing
        Private _NumeroRiferimentoElenco As Integer? = Nothing
        ''' <summary>
        ''' Holds one finished line per added operation, prefix included, in call order. Salva joins
        ''' the lines with CRLF after the frontespizio. InizializzaDichiarazione creates a new list,
        ''' so lines added before a re-initialisation are dropped.
        ''' </summary>
        Private _Records As IList(Of String) = Nothing

        ''' <summary>
        ''' Per-section line counters, shared by the sales and purchase methods that have the same
        ''' section number. Each Aggiungi increments its counter before building the prefix, so the
        ''' first line of a section carries progressive 1 and the counter ends equal to the number
        ''' of lines. Salva copies the counters into the frontespizio.
        ''' </summary>
        Private _ContatoreRecordSezione1 As Integer
        Private _ContatoreRecordSezione2 As Integer
        Private _ContatoreRecordSezione3 As Integer
        Private _ContatoreRecordSezione4 As Integer
        Private _ContatoreRecordSezione5 As Integer
        ''' <summary>
        ''' Running euro totals for sections 1 to 4. Section 5 has no total because call-off-stock
        ''' lines carry no amount. Section 2 adds signed variations, so its total can go negative;
        ''' this is why the frontespizio writes it through Campo17 rather than CampoTipo9.
        ''' </summary>
        Private _AmmontareOperazioniSezione1 As Long
        Private _AmmontareOperazioniSezione2 As Long
        Private _AmmontareOperazioniSezione3 As Long
        Private _AmmontareOperazioniSezione4 As Long

        ''' <summary>
        ''' Used only by Salva for the first frontespizio field. A value outside the two members,
        ''' such as an integer cast to the enum, raises NotImplementedException.
        ''' </summary>
        Private Function EnTipoRiepilogoToString(value As EnTipoRiepilogo) As String
            Select Case value
                Case EnTipoRiepilogo.C_Vendite
                    Return "C"
                Case EnTipoRiepilogo.A_Acquisti
                    Return "A"
                Case Else
                    Throw New NotImplementedException($"{NameOf(EnTipoRiepilogoToString)}: valore '{value.ToString()}' non gestito")
            End Select
        End Function

        ''' <summary>
        ''' Accepted transaction nature A codes are 1 to 9 without 6. The same array guards the
        ''' goods Aggiungi methods and matches the key set of the A-to-B compatibility map below.
        ''' </summary>
        Private NaturaTransazioneACodiciAccettati As Integer() = {1, 2, 3, 4, 5, 7, 8, 9}
        ''' <summary>
        ''' Maps each accepted code to a letter in order: A for 1 through E for 5, then F for 7, G
        ''' for 8 and H for 9, because 6 is skipped. A code outside the array raises
        ''' ApplicationException before the Select is reached, so the Case Else is hit only if the
        ''' array and the cases come to differ.
        ''' </summary>
        Private Function NaturaTransazioneAToCodiceLetterale(value As Integer) As Char
            If NaturaTransazioneACodiciAccettati.Contains(value) Then
                Select Case value
                    Case 1
                        Return "A"c
                    Case 2
                        Return "B"c
                    Case 3
                        Return "C"c
                    Case 4
                        Return "D"c
                    Case 5
                        Return "E"c
                    Case 7
                        Return "F"c
                    Case 8
                        Return "G"c
                    Case 9
                        Return "H"c
                    Case Else
                        Throw New NotImplementedException($"{NameOf(NaturaTransazioneAToCodiceLetterale)}: valore '{value.ToString()}' non gestito")
                End Select
            Else
                Throw New ApplicationException($"{NameOf(NaturaTransazioneAToCodiceLetterale)}: valore '{value.ToString()}' non accettato")
            End If
        End Function

        ''' <summary>
        ''' Backing store for the A-to-B compatibility map, filled on the first read of the property
        ''' below. The separate Loaded flag, rather than a Nothing test, decides whether the map is
        ''' built.
        ''' </summary>
        Private NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap As Dictionary(Of Integer, IEnumerable(Of Integer))
        Private NaturaTransazioneACodiciNaturaTransazioneBAccettatiLoaded As Boolean = False
        Private ReadOnly Property NaturaTransazioneACodiciNaturaTransazioneBAccettati As Dictionary(Of Integer, IEnumerable(Of Integer))
            Get
                ' The map is built once per instance, without locking. Each accepted A code is a
                ' key, so the lookups in the goods methods, which run only after A has been
                ' validated and proven present, always find an entry. For example, A=3 admits B
                ' from 1 to 4 and A=9 admits B of 1 or 9. A=8 maps to an empty set, so any B given
                ' with it is rejected and only a missing B passes.
                If Not NaturaTransazioneACodiciNaturaTransazioneBAccettatiLoaded Then
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap = New Dictionary(Of Integer, IEnumerable(Of Integer))
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(1, {1, 2})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(2, {1, 2, 3})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(3, {1, 2, 3, 4})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(4, {1, 2})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(5, {1, 2})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(7, {1, 2})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(8, {})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap.Add(9, {1, 9})
                    NaturaTransazioneACodiciNaturaTransazioneBAccettatiLoaded = True
                End If
                Return NaturaTransazioneACodiciNaturaTransazioneBAccettatiMap
            End Get
        End Property

        ''' <summary>
        ''' Each member writes the letter that comes before the underscore in its name, so
        ''' F_FCA_FAS_FOB gives "F". None yields an empty string, which its one-character field
        ''' writes as a space. Any value outside the members throws NotImplementedException.
        ''' </summary>
        Private Function EnCondizioniConsegnaToString(value As EnCondizioniConsegna) As String
            Select Case value
                Case EnCondizioniConsegna.None
                    Return String.Empty
                Case EnCondizioniConsegna.E_EXW
                    Return "E"
                Case EnCondizioniConsegna.F_FCA_FAS_FOB
                    Return "F"
                Case EnCondizioniConsegna.C_CFR_CIF_CPT_CIP
                    Return "C"
                Case EnCondizioniConsegna.D_DAF_DES_DEQ_DDU_DDP
                    Return "D"
                Case Else
                    Throw New NotImplementedException($"{NameOf(EnCondizioniConsegnaToString)}: valore '{value.ToString()}' non gestito")
            End Select
        End Function

        ''' <summary>
        ''' Returns "I" or "R" for the two delivery modes. None returns an empty string, which the
        ''' one-character field writes as a space.
        ''' </summary>
        Private Function EnModalitaErogazioneToString(value As EnModalitaErogazione) As String
            Select Case value
                Case EnModalitaErogazione.None
                    Return String.Empty
                Case EnModalitaErogazione.I_Servizio_erogato_in_unica_soluzione
                    Return "I"
                Case EnModalitaErogazione.R_Servizio_erogato_a_piu_riprese
                    Return "R"
                Case Else
                    Throw New NotImplementedException($"{NameOf(EnModalitaErogazioneToString)}: valore '{value.ToString()}' non gestito")
            End Select
        End Function

        ''' <summary>
        ''' Returns "B", "A" or "X". None returns an empty string, which its one-character field
        ''' pads to a space. Any other value raises NotImplementedException.
        ''' </summary>
        Private Function EnModalitaIncassoToString(value As EnModalitaIncasso) As String
            Select Case value
                Case EnModalitaIncasso.None
                    Return String.Empty
                Case EnModalitaIncasso.B_Bonifico
                    Return "B"
                Case EnModalitaIncasso.A_Accredito
                    Return "A"
                Case EnModalitaIncasso.X_Altro
                    Return "X"
                Case Else
                    Throw New NotImplementedException($"{NameOf(EnModalitaIncassoToString)}: valore '{value.ToString()}' non gestito")
            End Select
        End Function

        ''' <summary>
        ''' Imposta il riepilogo su cui si sta lavorando
        ''' </summary>
        ''' <param name="tipoRiepilogo"></param>
        ''' <param name="anno"></param>
        ''' <param name="mese">Obbligatorio se periodicità mensile</param>
        ''' <param name="trimestre">Obbligatorio se periodicità trimestrale</param>
        Public Sub InizializzaDichiarazione(tipoRiepilogo As EnTipoRiepilogo,
                                            anno As Integer,
                                            mese As Integer?,
                                            trimestre As Integer?,
                                            partitaIvaSoggettoObbligato As Long,
                                            contenutoElenchi As EnContenutoElenchi,
                                            casiParticolari As EnCasiParticolari,
                                            partitaIvaSoggettoDelegato As Long,
                                            partitaIvaPresentatore As Long,
                                            numeroRiferimentoElenco As Integer)
            ' Every argument is checked before anything is stored, so a failed call leaves the
            ' previous declaration untouched. On success the call overwrites the header, replaces
            ' the record list and zeroes all counters and totals, discarding lines added earlier.
            ' It must run before any Aggiungi or Salva call. The year must fit four digits even
            ' though Salva writes only its last two.
            If anno < 1 OrElse anno > 9999 Then
                Throw New ApplicationException("L'anno deve essere compreso tra 1 e 9999")
            End If

            ' Not binds tighter than Xor, so this reads as (Not mese.HasValue) Xor
            ' trimestre.HasValue. If neither is given the result is True Xor False, which throws.
            ' If both are given it is False Xor True, which also throws. If exactly one is given
            ' the result is False either way, so exactly one of month and quarter must be
            ' supplied.
            If Not mese.HasValue Xor trimestre.HasValue Then
                Throw New ApplicationException("Specificare il mese o il trimestre")
            End If

            If mese.HasValue Then
                If mese.Value < 1 OrElse mese.Value > 12 Then
                    Throw New ApplicationException("Il mese deve essere compreso tra 1 e 12")
                End If
            End If
            If trimestre.HasValue Then
                If trimestre.Value < 1 OrElse trimestre.Value > 4 Then
                    Throw New ApplicationException("Il trimestre deve essere compreso tra 1 e 4")
                End If
            End If

            ' Lengths are measured on the decimal text of the Long. An 11-digit number such as
            ' 12345678901 passes, while a 12-digit one fails. A negative number counts its minus
            ' sign. The limits equal the widths of the 11- and 6-digit numeric fields in the
            ' prefix and the frontespizio.
            If CStr(partitaIvaSoggettoObbligato).Length > 11 Then
                Throw New ApplicationException("La partita IVA del soggetto obbligato eccede gli 11 caratteri consentiti")
            End If

            If CStr(partitaIvaSoggettoDelegato).Length > 11 Then
                Throw New ApplicationException("La partita IVA del soggetto delegato eccede gli 11 caratteri consentiti")
            End If

            If CStr(partitaIvaPresentatore).Length > 11 Then
                Throw New ApplicationException("La partita IVA del presentatore eccede gli 11 caratteri consentiti")
            End If

            If CStr(numeroRiferimentoElenco).Length > 6 Then
                Throw New ApplicationException("Il numero di riferimento dell'elenco eccede i 6 caratteri consentiti")
            End If

            _TipoRiepilogo = tipoRiepilogo
            _Anno = anno
            _Mese = mese
            _Trimestre = trimestre
            _PartitaIvaSoggettoObbligato = partitaIvaSoggettoObbligato
            _ContenutoElenchi = contenutoElenchi
            _CasiParticolari = casiParticolari
            _PartitaIvaSoggettoDelegato = partitaIvaSoggettoDelegato
            _PartitaIvaPresentatore = partitaIvaPresentatore
            _NumeroRiferimentoElenco = numeroRiferimentoElenco
            ' A fresh list and zeroed accumulators let the same instance build another
            ' declaration. Counters restart at zero, so progressives begin again at 1.
            _Records = New List(Of String)

            _ContatoreRecordSezione1 = 0
            _ContatoreRecordSezione2 = 0
            _ContatoreRecordSezione3 = 0
            _ContatoreRecordSezione4 = 0
            _ContatoreRecordSezione5 = 0

            _AmmontareOperazioniSezione1 = 0
            _AmmontareOperazioniSezione2 = 0
            _AmmontareOperazioniSezione3 = 0
            _AmmontareOperazioniSezione4 = 0
        End Sub

        ''' <summary>
        ''' Builds the prefix shared by every line: the constant "EUROX", the presenter VAT number,
        ''' the list reference number, the record type and the progressive within the section. The
        ''' declared widths are 5, 11, 6, 1 and 5, 28 in all. Salva passes 0 and 0 for the
        ''' frontespizio. Each Aggiungi passes its section number, 1 to 5, and the counter it has
        ''' just incremented.
        ''' </summary>
        Private Function GetParteFissa(tipoRecord As Integer, numeroProgressivoRigaDettaglioSezione As Integer) As String
            Dim parteFissa = New RecordParteFissa With {
                .CampoFisso = New CampoTipoX(5) With {.Valore = "EUROX"},
                .PartitaIvaPresentatore = New CampoTipo9(11) With {.Valore = _PartitaIvaPresentatore.Value},
                .NumeroRiferimentoElenco = New CampoTipo9(6) With {.Valore = _NumeroRiferimentoElenco.Value},
                .TipoRecord = New CampoTipo9(1) With {.Valore = tipoRecord},
                .NumeroProgressivoRigaDettaglioSezione = New CampoTipo9(5) With {.Valore = numeroProgressivoRigaDettaglioSezione}
                }
            Return parteFissa.GetOutput
        End Function

#End Region

#Region "Vendite"

        ''' <summary>
        ''' Every Aggiungi calls this first, passing True from the purchase methods and False from
        ''' the sales methods. A sales operation on a purchase summary, or the reverse, therefore
        ''' fails before any other check or state change. Because the section counters and totals
        ''' are shared, this check is what keeps sales and purchase lines out of the same file.
        ''' </summary>
        Private Sub ValidaTipoRiepilogo(acquisti As Boolean)
            Const e As String = "Impossibile aggiungere operazioni relative a {0} in un riepilogo relativo a {1}"
            If Not acquisti Then
                If _TipoRiepilogo.Value <> EnTipoRiepilogo.C_Vendite Then
                    Throw New ApplicationException(String.Format(e, "vendite", "acquisti"))
                End If
            Else
                If _TipoRiepilogo.Value <> EnTipoRiepilogo.A_Acquisti Then
                    Throw New ApplicationException(String.Format(e, "acquisti", "vendite"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inserisce una cessione di beni registrata nel periodo
        ''' </summary>
        ''' <param name="codiceNomenclaturaCombinataMerce">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="massaNettaKg">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="unitaSupplementari">Obbligatorio se periodicità mensile, in presenza di unità di misura supplementare (static)</param>
        ''' <param name="valoreStatisticoEuro">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="condizioniConsegna">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="modoTrasporto">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="codicePaeseDestinazione">Obbligatorio se periodicità mensile (obbligatorio per periodo di imposta dal 2016)</param>
        ''' <param name="codiceProvinciaOrigineMerce">Obbligatorio se periodicità mensile</param>
        ''' <param name="codiceNaturaTransazioneB">Obbligatoriamente valido in conformità alle tabelle di compatibilità dei codici naturale della
        ''' transazione A e B rispetto al tipo cessione/acquisizione solo se periodicità mensile</param>
        ''' <param name="codicePaeseOrigineMerce">Obbligatorio a seconda dell'annualità e se periodicità mensile</param>
        Public Sub AggiungiCessioneDiBeniRegistrataNelPeriodo(codiceStatoMembroAcquirente As String,
                                                              codiceIvaAcquirente As String,
                                                              ammontareOperazioniEuro As Long,
                                                              codiceNaturaTransazioneA As Integer?,
                                                              codiceNomenclaturaCombinataMerce As Integer?,
                                                              massaNettaKg As Long?,
                                                              unitaSupplementari As Long?,
                                                              valoreStatisticoEuro As Long?,
                                                              condizioniConsegna As EnCondizioniConsegna,
                                                              modoTrasporto As EnModoTrasporto,
                                                              codicePaeseDestinazione As String,
                                                              codiceProvinciaOrigineMerce As String,
                                                              codiceNaturaTransazioneB As Integer?,
                                                              codicePaeseOrigineMerce As String)
            ' Validates one goods sale and appends it as a section 1 line. Checks valid for any
            ' periodicity come first; the block guarded by _Mese then makes the statistical data
            ' mandatory. On quarterly declarations the statistical arguments are neither validated
            ' nor written, although the nomenclature and A codes still are. String arguments are
            ' read through .Length, so passing Nothing fails instead of counting as empty.
            ValidaTipoRiepilogo(False)

            If codiceStatoMembroAcquirente.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro dell'acquirente deve avere lunghezza pari a 2 caratteri")
            End If

            ' The buyer VAT code is free text of 2 to 12 characters, matching its 12-wide text
            ' field. Shorter values are padded with spaces on the right.
            If codiceIvaAcquirente.Length < 2 OrElse codiceIvaAcquirente.Length > 12 Then
                Throw New ApplicationException("Il codice IVA dell'acquirente deve avere una lunghezza compresa tra 2 e 12 caratteri")
            End If

            ' Zero passes. Sales amounts are added to the section 1 total unchanged, so that total
            ' never goes negative.
            If ammontareOperazioniEuro < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni non può essere negativo")
            End If

            ' The nomenclature code is optional on quarterly declarations. When it is given it
            ' must be positive: zero and negatives throw, while Nothing passes and is written as
            ' blanks.
            If codiceNomenclaturaCombinataMerce IsNot Nothing AndAlso codiceNomenclaturaCombinataMerce.Value <= 0 Then
                Throw New ApplicationException("Codice nomenclatura combinata merce non valido")
            End If

            If codiceNaturaTransazioneA IsNot Nothing AndAlso Not NaturaTransazioneACodiciAccettati.Contains(codiceNaturaTransazioneA.Value) Then
                Throw New ApplicationException("Codice natura transazione A non valido")
            End If

            ' On monthly declarations every statistical field becomes mandatory. The order inside
            ' this block matters. codiceNaturaTransazioneA is proven non-Nothing before the B
            ' check reads its Value. massaNettaKg and valoreStatisticoEuro are proven present
            ' before the record reads their Value.
            If _Mese IsNot Nothing Then
                If codiceNomenclaturaCombinataMerce Is Nothing Then
                    Throw New ApplicationException("Necessario specificare la nomenclatura combinata merce sulle dichiarazioni mensili")
                End If

                If massaNettaKg Is Nothing Then
                    Throw New ApplicationException("Massa netta (kg) non specificata")
                End If
                If massaNettaKg.Value <= 0 Then
                    Throw New ApplicationException("Massa netta (kg) non valida (minore o uguale a zero)")
                End If

                If codiceNaturaTransazioneA Is Nothing Then
                    Throw New ApplicationException("Codice natura transazione A non specificato")
                End If

                ' Supplementary units stay optional. Only a negative value is refused, so both
                ' zero and Nothing pass; Nothing is then written as ten spaces.
                If unitaSupplementari IsNot Nothing AndAlso unitaSupplementari.Value < 0 Then
                    Throw New ApplicationException("Valore unità supplementari non valido (minore o uguale a zero)")
                End If

                If valoreStatisticoEuro Is Nothing OrElse valoreStatisticoEuro.Value <= 0 Then
                    Throw New ApplicationException("Valore statistico in euro non specificato o minore/uguale a zero")
                End If

                If condizioniConsegna = EnCondizioniConsegna.None Then
                    Throw New ApplicationException("Condizioni di consegna non specificate")
                End If

                If modoTrasporto = EnModoTrasporto.None Then
                    Throw New ApplicationException("Modo di trasporto non specificato")
                End If

                ' Destination country, origin province and, further down, origin country must each
                ' be exactly two characters. Their two-character text fields are then filled with
                ' no padding.
                If codicePaeseDestinazione.Length <> 2 Then
                    Throw New ApplicationException("Il codice del paese di destinazione deve avere lunghezza pari a 2 caratteri")
                End If

                If codiceProvinciaOrigineMerce.Length <> 2 Then
                    Throw New ApplicationException("Il codice della provincia di origine della merce deve avere lunghezza pari a 2 caratteri")
                End If

                ' B is optional. When it is given, it must appear in the set listed for the
                ' validated A code. For example, A=1 with B=2 passes, A=1 with B=3 throws, and A=8
                ' with any B throws.
                If codiceNaturaTransazioneB IsNot Nothing AndAlso Not NaturaTransazioneACodiciNaturaTransazioneBAccettati(codiceNaturaTransazioneA.Value).Contains(codiceNaturaTransazioneB.Value) Then
                    Throw New ApplicationException("Il codice della natura transazione B non è valido per il codice natura transazione A specificato")
                End If

                If codicePaeseOrigineMerce.Length <> 2 Then
                    Throw New ApplicationException("Il codice del paese di origine della merce deve avere lunghezza pari a 2 caratteri")
                End If
            End If

            ' Fields shared by both periodicities are set here. The A and B codes are written as
            ' their decimal digit through CStr, one character wide, and a missing code becomes a
            ' blank. A missing nomenclature code goes through a typed Nothing, so the Long? field
            ' stays empty and renders as 8 spaces.
            Dim record = New RecordSezione1Vendite With {
                .CodiceStatoMembroAcquirente = New CampoTipoX(2) With {.Valore = codiceStatoMembroAcquirente},
                .CodiceIvaAcquirente = New CampoTipoX(12) With {.Valore = codiceIvaAcquirente},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .CodiceNaturaTransazioneA = New CampoTipoX(1) With {.Valore = If(codiceNaturaTransazioneA Is Nothing, String.Empty, CStr(codiceNaturaTransazioneA.Value))},
                .CodiceNomenclaturaCombinataMerce = New CampoTipo9(8) With {
                    .Valore = If(codiceNomenclaturaCombinataMerce Is Nothing, CType(Nothing, Long?), codiceNomenclaturaCombinataMerce)}
            }
            ' Statistical fields are filled only on monthly declarations, matching the flag later
            ' passed to GetOutput. On quarterly declarations they keep their empty defaults and
            ' are not emitted. UnitaSupplementari is assigned as Long?, so when it is omitted it
            ' writes 10 spaces.
            If _Mese IsNot Nothing Then
                record.MassaNettaKg = New CampoTipo9(10) With {.Valore = massaNettaKg.Value}
                record.UnitaSupplementari = New CampoTipo9(10) With {.Valore = unitaSupplementari}
                record.ValoreStatisticoEuro = New CampoTipo9(13) With {.Valore = valoreStatisticoEuro.Value}
                record.CodiceCondizioniConsegna = New CampoTipoX(1) With {.Valore = EnCondizioniConsegnaToString(condizioniConsegna)}
                ' CInt of the enum gives the transport digit, for example 3 for Stradale. It is
                ' written into a one-digit numeric field; None has already been rejected above.
                record.CodiceModoTrasporto = New CampoTipo9(1) With {.Valore = CInt(modoTrasporto)}
                record.CodicePaeseDestinazione = New CampoTipoX(2) With {.Valore = codicePaeseDestinazione}
                record.CodiceProvinciaOrigineMerce = New CampoTipoX(2) With {.Valore = codiceProvinciaOrigineMerce}
                record.CodiceNaturaTransazioneB = New CampoTipoX(1) With {.Valore = If(codiceNaturaTransazioneB Is Nothing, String.Empty, CStr(codiceNaturaTransazioneB.Value))}
                record.CodicePaeseDiOrigineMerce = New CampoTipoX(2) With {.Valore = codicePaeseOrigineMerce}
            End If

            ' The counter is incremented before the prefix is built, so the third sale added
            ' carries progressive 3. The euro amount joins the section 1 total reported by the
            ' frontespizio. The monthly flag selects a record layout of 36 or 78 characters by
            ' declared widths.
            _ContatoreRecordSezione1 += 1
            _AmmontareOperazioniSezione1 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(1, _ContatoreRecordSezione1) & record.GetOutput(_Mese IsNot Nothing))
        End Sub

        ''' <summary>
        ''' Inserisce una rettifica di cessione di beni registrata in un periodo precedente
        ''' </summary>
        ''' <param name="annoRiepilogoDaRettificareInFormatoAA">Anno in formato AA</param>
        ''' <param name="codiceStatoMembroAcquirente">Obbligatorio, a seconda dell'annualità, in presenza dei codici IVA attribuiti agli acquirenti da stati terzi</param>
        ''' <param name="codiceIvaAcquirente">Obbligatorio, a seconda dell'annualità, in presenza dei codici IVA attribuiti agli acquirenti da stati terzi</param>
        ''' <param name="ammontareOperazioniVariazioniConSegnoInEuro"></param>
        ''' <param name="codiceNaturaTransazioneA"></param>
        ''' <param name="codiceNomenclaturaCombinataMerce"></param>
        ''' <param name="valoreStatisticoInEuro">obbligatorio solo se periodicità mensile</param>
        Public Sub AggiungiRettificaCessioneDiBeniPeriodoPrecedente(meseRiepilogoDaRettificare As Integer?,
                                                                    trimestreRiepilogoDaRettificare As Integer?,
                                                                    annoRiepilogoDaRettificareInFormatoAA As Integer,
                                                                    codiceStatoMembroAcquirente As String,
                                                                    codiceIvaAcquirente As String,
                                                                    ammontareOperazioniVariazioniConSegnoInEuro As Long,
                                                                    codiceNaturaTransazioneA As Integer,
                                                                    codiceNomenclaturaCombinataMerce As Integer,
                                                                    valoreStatisticoInEuro As Long?)
            ' Records a change to a goods sale of an earlier period as a section 2 line. The
            ' amount carries its sign: the record splits it into a sign character and an absolute
            ' value, while the section total adds it with its sign. The corrected period is given
            ' by month or quarter plus a two-digit year, independently of the current
            ' declaration's periodicity.
            ValidaTipoRiepilogo(False)

            ' The year is taken in two-digit form, so 2023 is passed as 23. The range 0 to 99 fits
            ' the 2-digit numeric field.
            If annoRiepilogoDaRettificareInFormatoAA < 0 OrElse annoRiepilogoDaRettificareInFormatoAA > 99 Then
                Throw New ApplicationException("L'anno del riepilogo da rettificare deve essere compreso tra 0 e 99")
            End If

            ' Uses the same Xor test as InizializzaDichiarazione, applied to the period being
            ' corrected: exactly one of month and quarter must be given. The chosen one is then
            ' range-checked below.
            If Not meseRiepilogoDaRettificare.HasValue Xor trimestreRiepilogoDaRettificare.HasValue Then
                Throw New ApplicationException("Specificare il mese o il trimestre del riepilogo da rettificare")
            End If

            If meseRiepilogoDaRettificare.HasValue Then
                If meseRiepilogoDaRettificare.Value < 1 OrElse meseRiepilogoDaRettificare.Value > 12 Then
                    Throw New ApplicationException("Il mese del riepilogo da rettificare deve essere compreso tra 1 e 12")
                End If
            End If
            If trimestreRiepilogoDaRettificare.HasValue Then
                If trimestreRiepilogoDaRettificare.Value < 1 OrElse trimestreRiepilogoDaRettificare.Value > 4 Then
                    Throw New ApplicationException("Il trimestre del riepilogo da rettificare deve essere compreso tra 1 e 4")
                End If
            End If

            If codiceStatoMembroAcquirente.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro dell'acquirente deve avere lunghezza pari a 2 caratteri")
            End If

            If codiceIvaAcquirente.Length < 2 OrElse codiceIvaAcquirente.Length > 12 Then
                Throw New ApplicationException("Il codice IVA dell'acquirente deve avere una lunghezza compresa tra 2 e 12 caratteri")
            End If

            If Not NaturaTransazioneACodiciAccettati.Contains(codiceNaturaTransazioneA) Then
                Throw New ApplicationException("Codice natura transazione A non valido")
            End If

            If codiceNomenclaturaCombinataMerce <= 0 Then
                Throw New ApplicationException("Codice nomenclatura combinata merce non valido")
            End If

            ' The validation follows the corrected period: if a month is given, a statistical
            ' value of zero or more is required. Whether the value is written follows the current
            ' declaration instead. On a quarterly declaration it is checked but not emitted; on a
            ' monthly one correcting a quarter it may be Nothing and then writes 13 spaces.
            If meseRiepilogoDaRettificare.HasValue Then
                If valoreStatisticoInEuro Is Nothing OrElse valoreStatisticoInEuro.Value < 0 Then
                    Throw New ApplicationException("Necessario specifcare il valore statistico sulle rettifiche di dichiarazioni mensili")
                End If
            End If

            ' The month and quarter fields take the nullable arguments directly. The one not
            ' supplied renders as spaces of its width, 2 or 1, so only one of them carries digits.
            Dim record = New RecordSezione2Vendite With {
                .MeseRiepilogoDaRettificare = New CampoTipo9(2) With {.Valore = meseRiepilogoDaRettificare},
                .TrimestreRiepilogoDaRettificare = New CampoTipo9(1) With {.Valore = trimestreRiepilogoDaRettificare},
                .AnnoRiepilogoDaRettificare = New CampoTipo9(2) With {.Valore = annoRiepilogoDaRettificareInFormatoAA},
                .CodiceStatoMembroAcquirente = New CampoTipoX(2) With {.Valore = codiceStatoMembroAcquirente},
                .CodiceIvaAcquirente = New CampoTipoX(12) With {.Valore = codiceIvaAcquirente},
                .SegnoVariazioni = New CampoTipoX(1) With {.Valore = If(ammontareOperazioniVariazioniConSegnoInEuro >= 0, "+", "-")},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = Math.Abs(ammontareOperazioniVariazioniConSegnoInEuro)},
                .CodiceNaturaTransazioneA = New CampoTipoX(1) With {.Valore = CStr(codiceNaturaTransazioneA)},
                .CodiceNomenclaturaCombinataMerce = New CampoTipo9(8) With {.Valore = codiceNomenclaturaCombinataMerce}
                }
            If _Mese IsNot Nothing Then
                record.ValoreStatisticoEuro = New CampoTipo9(13) With {.Valore = valoreStatisticoInEuro}
            End If

            ' The section 2 total is signed. Adjustments of +400 and -700 leave -300, which Salva
            ' writes through Campo17.
            _ContatoreRecordSezione2 += 1
            _AmmontareOperazioniSezione2 += ammontareOperazioniVariazioniConSegnoInEuro
            _Records.Add(GetParteFissa(2, _ContatoreRecordSezione2) & record.GetOutput(_Mese IsNot Nothing))
        End Sub

        ''' <summary>
        ''' Inserisce un servizio reso registrato nel periodo
        ''' </summary>
        ''' <param name="codiceServizioClassificazioneCPA"></param>
        ''' <param name="modalitaErogazione">obbligatoria solo per periodo di imposta dal 2015</param>
        ''' <param name="modalitaIncasso">obbligatoria solo per periodo di imposta dal 2015</param>
        ''' <param name="codicePaesePagamento">obbligatoria per periodo di imposta dal 2015</param>
        Public Sub AggiungiServizioResoRegistrataNelPeriodo(codiceStatoMembroAcquirente As String,
                                                            codiceIvaAcquirente As String,
                                                            ammontareOperazioniEuro As Long,
                                                            numeroFattura As String,
                                                            dataFattura As Date,
                                                            codiceServizioClassificazioneCPA As Integer,
                                                            modalitaErogazione As EnModalitaErogazione,
                                                            modalitaIncasso As EnModalitaIncasso,
                                                            codicePaesePagamento As String)
            ' Services rendered go to section 3 of a sales summary. Every check is shared with the
            ' section 4 correction through ValidaDatiComuniSezioni3e4Vendite. The record has the
            ' same layout on monthly and quarterly declarations, so its GetOutput takes no flag.
            ValidaTipoRiepilogo(False)

            ValidaDatiComuniSezioni3e4Vendite(codiceStatoMembroAcquirente,
                                              codiceIvaAcquirente,
                                              ammontareOperazioniEuro,
                                              numeroFattura,
                                              dataFattura,
                                              codiceServizioClassificazioneCPA,
                                              modalitaErogazione,
                                              modalitaIncasso,
                                              codicePaesePagamento)

            ' The invoice date is written as ddMMyy. The two enum codes become one letter each, or
            ' a blank for None. The invoice number is padded to 15 characters.
            Dim record = New RecordSezione3Vendite With {
                .CodiceStatoMembroAcquirente = New CampoTipoX(2) With {.Valore = codiceStatoMembroAcquirente},
                .CodiceIvaAcquirente = New CampoTipoX(12) With {.Valore = codiceIvaAcquirente},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .NumeroFattura = New CampoTipoX(15) With {.Valore = numeroFattura},
                .DataFattura = New CampoTipoData() With {.Valore = dataFattura},
                .CodiceServizio = New CampoTipo9(6) With {.Valore = codiceServizioClassificazioneCPA},
                .ModalitaErogazione = New CampoTipoX(1) With {.Valore = EnModalitaErogazioneToString(modalitaErogazione)},
                .ModalitaIncasso = New CampoTipoX(1) With {.Valore = EnModalitaIncassoToString(modalitaIncasso)},
                .CodicePaesePagamento = New CampoTipoX(2) With {.Valore = codicePaesePagamento}
                }

            ' The counter is incremented before the prefix is built, and the non-negative amount
            ' is added to the section 3 total reported in the frontespizio.
            _ContatoreRecordSezione3 += 1
            _AmmontareOperazioniSezione3 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(3, _ContatoreRecordSezione3) & record.GetOutput())
        End Sub

        ''' <summary>
        ''' Inserisce una rettifica di servizio reso riferita ad un periodo precedente
        ''' </summary>
        ''' <param name="codiceSezioneDoganaleRegistrazioneElencoDaRettificare"></param>
        ''' <param name="annoRegistrazioneElencoDaRettificareInFormatoAA"></param>
        ''' <param name="protocolloElencoDaRettificare"></param>
        ''' <param name="progressivoSezione3ElencoDaRettificare"></param>
        ''' <param name="codiceServizioClassificazioneCPA"></param>
        ''' <param name="modalitaErogazione">obbligatoria per imposta dal 2015</param>
        ''' <param name="modalitaIncasso">obbligatoria per imposta dal 2015</param>
        ''' <param name="codicePaesePagamento">obbligatoria per imposta 2015 e successivi</param>
        Public Sub AggiungiRettificaServizioResoPeriodoPrecedente(codiceSezioneDoganaleRegistrazioneElencoDaRettificare As Integer,
                                                                  annoRegistrazioneElencoDaRettificareInFormatoAA As Integer,
                                                                  protocolloElencoDaRettificare As Integer,
                                                                  progressivoSezione3ElencoDaRettificare As Integer,
                                                                  codiceStatoMembroAcquirente As String,
                                                                  codiceIvaAcquirente As String,
                                                                  ammontareOperazioniEuro As Long,
                                                                  numeroFattura As String,
                                                                  dataFattura As Date,
                                                                  codiceServizioClassificazioneCPA As Integer,
                                                                  modalitaErogazione As EnModalitaErogazione,
                                                                  modalitaIncasso As EnModalitaIncasso,
                                                                  codicePaesePagamento As String)
            ' Corrects a service on an earlier list. The first four arguments identify the customs
            ' section, the two-digit year, the protocol and the section 3 progressive of that
            ' list. Each must be positive and fit its field width by digit count: 6, 2, 6 and 5.
            ' The remaining data pass the same validator as a new service, including the rule that
            ' the invoice date falls in the current declaration's period.
            ValidaTipoRiepilogo(False)

            If codiceSezioneDoganaleRegistrazioneElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Codice sezione doganale di registrazione dell'elenco da rettificare non specificato")
            End If

            ' The limit is measured on the decimal text. For example, 123456 passes and 1234567
            ' fails, matching the 6-digit field.
            If CStr(codiceSezioneDoganaleRegistrazioneElencoDaRettificare).Length > 6 Then
                Throw New ApplicationException("Il codice della sezione doganale di registrazione dell'elenco da rettificare non può avere lunghezza superiore ai 6 caratteri")
            End If

            If annoRegistrazioneElencoDaRettificareInFormatoAA < 0 OrElse annoRegistrazioneElencoDaRettificareInFormatoAA > 99 Then
                Throw New ApplicationException("L'anno di registrazione del riepilogo da rettificare deve essere compreso tra 0 e 99")
            End If

            If protocolloElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Protocollo elenco da rettificare non specificato")
            End If

            If CStr(protocolloElencoDaRettificare).Length > 6 Then
                Throw New ApplicationException("Il protocollo dell'elenco da rettificare non può avere lunghezza superiore ai 6 caratteri")
            End If

            If progressivoSezione3ElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Progressivo sezione 3 dell'elenco da rettificare non specificato")
            End If

            If CStr(progressivoSezione3ElencoDaRettificare).Length > 5 Then
                Throw New ApplicationException("Il progressivo della sezione 3 dell'elenco da rettificare non può avere lunghezza superiore ai 5 caratteri")
            End If

            ValidaDatiComuniSezioni3e4Vendite(codiceStatoMembroAcquirente,
                                              codiceIvaAcquirente,
                                              ammontareOperazioniEuro,
                                              numeroFattura,
                                              dataFattura,
                                              codiceServizioClassificazioneCPA,
                                              modalitaErogazione,
                                              modalitaIncasso,
                                              codicePaesePagamento)

            ' The four identifying fields come first, then the same data as a section 3 record.
            ' The declared widths add up to 77 characters.
            Dim record = New RecordSezione4Vendite With {
                .CodiceSezioneDoganaleRegistrazioneElencoDaRettificare = New CampoTipo9(6) With {.Valore = codiceSezioneDoganaleRegistrazioneElencoDaRettificare},
                .AnnoRegistrazioneElencoDaRettificare = New CampoTipo9(2) With {.Valore = annoRegistrazioneElencoDaRettificareInFormatoAA},
                .ProtocolloElencoDaRettificare = New CampoTipo9(6) With {.Valore = protocolloElencoDaRettificare},
                .ProgressivoSezione3DaRettificare = New CampoTipo9(5) With {.Valore = progressivoSezione3ElencoDaRettificare},
                .CodiceStatoMembroAcquirente = New CampoTipoX(2) With {.Valore = codiceStatoMembroAcquirente},
                .CodiceIvaAcquirente = New CampoTipoX(12) With {.Valore = codiceIvaAcquirente},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .NumeroFattura = New CampoTipoX(15) With {.Valore = numeroFattura},
                .DataFattura = New CampoTipoData() With {.Valore = dataFattura},
                .CodiceServizio = New CampoTipo9(6) With {.Valore = codiceServizioClassificazioneCPA},
                .ModalitaErogazione = New CampoTipoX(1) With {.Valore = EnModalitaErogazioneToString(modalitaErogazione)},
                .ModalitaIncasso = New CampoTipoX(1) With {.Valore = EnModalitaIncassoToString(modalitaIncasso)},
                .CodicePaesePagamento = New CampoTipoX(2) With {.Valore = codicePaesePagamento}
                }

            ' Corrections of services are added to the section 4 total as non-negative amounts,
            ' since the shared validator rejects negatives. Section 4 therefore needs no sign
            ' character.
            _ContatoreRecordSezione4 += 1
            _AmmontareOperazioniSezione4 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(4, _ContatoreRecordSezione4) & record.GetOutput())
        End Sub

        ''' <summary>
        ''' Shared by sales sections 3 and 4. Unlike the purchase validator, it always requires the
        ''' invoice number and date, and it requires the date to fall in the declaration year and in
        ''' its month or quarter. The 2015 threshold for the delivery and collection modes is read
        ''' from the invoice year.
        ''' </summary>
        Private Sub ValidaDatiComuniSezioni3e4Vendite(codiceStatoMembroAcquirente As String,
                                                      codiceIvaAcquirente As String,
                                                      ammontareOperazioniEuro As Long,
                                                      numeroFattura As String,
                                                      dataFattura As Date,
                                                      codiceServizioClassificazioneCPA As Integer,
                                                      modalitaErogazione As EnModalitaErogazione,
                                                      modalitaIncasso As EnModalitaIncasso,
                                                      codicePaesePagamento As String)
            If codiceStatoMembroAcquirente.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro dell'acquirente deve avere lunghezza pari a 2 caratteri")
            End If

            If codiceIvaAcquirente.Length < 2 OrElse codiceIvaAcquirente.Length > 12 Then
                Throw New ApplicationException("Il codice IVA dell'acquirente deve avere una lunghezza compresa tra 2 e 12 caratteri")
            End If

            If ammontareOperazioniEuro < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni non può essere negativo")
            End If

            ' The blank test comes before the length test, so Nothing or a whitespace-only number
            ' is reported as missing and never reaches .Length.
            If String.IsNullOrWhiteSpace(numeroFattura) Then
                Throw New ApplicationException("Numero fattura non specificato")
            End If

            If numeroFattura.Length > 15 Then
                Throw New ApplicationException("Il numero fattura non può avere lunghezza superiore ai 15 caratteri")
            End If

            ' The date is not nullable here, so Date.MinValue stands for a missing invoice date.
            If dataFattura = Date.MinValue Then
                Throw New ApplicationException("Data fattura non specificata")
            End If

            If dataFattura.Year <> _Anno.Value Then
                Throw New ApplicationException("La data della fattura non rientra nell'anno della dichiarazione")
            End If

            If _Mese IsNot Nothing AndAlso dataFattura.Month <> _Mese.Value Then
                Throw New ApplicationException("La data della fattura non rientra nel mese della dichiarazione")
            End If
            ' The quarter of the invoice month is Ceiling(Month / 3), a Double division rounded
            ' up. May gives 5/3 ≈ 1.67, which becomes 2; June gives exactly 2. The month check and
            ' the quarter check each run only for the periodicity that was initialised.
            If _Trimestre IsNot Nothing AndAlso CInt(Math.Ceiling(dataFattura.Month / 3)) <> _Trimestre.Value Then
                Throw New ApplicationException("La data della fattura non rientra nel trimestre della dichiarazione")
            End If

            If codiceServizioClassificazioneCPA <= 0 Then
                Throw New ApplicationException("Codice servizio classificazione CPA non specificato")
            End If

            If CStr(codiceServizioClassificazioneCPA).Length > 6 Then
                Throw New ApplicationException("Il codice servizio classificazione CPA non può avere lunghezza superiore ai 6 caratteri")
            End If

            ' From invoice year 2015 onward both modes are mandatory. Earlier invoices may leave
            ' them as None, which is written as blanks.
            If dataFattura.Year >= 2015 Then
                If modalitaErogazione = EnModalitaErogazione.None Then
                    Throw New ApplicationException("Modalità di erogazione servizio non specificata")
                End If

                If modalitaIncasso = EnModalitaIncasso.None Then
                    Throw New ApplicationException("Modalità di incasso non specificata")
                End If
            End If

            ' On sales, the payment country is always required and must be exactly two characters.
            ' Nothing fails on .Length.
            If codicePaesePagamento.Length <> 2 Then
                Throw New ApplicationException("Il codice del paese di pagamento deve avere lunghezza pari a 2 caratteri")
            End If
        End Sub

        ''' <summary>
        ''' Inserisce una cessione di beni per call-off-stock
        ''' </summary>
        ''' <param name="tipoOperazione"></param>
        ''' <param name="codiceStatoMembroNuovoDestinatarioMerce">obbligatoria se campo precedente valorizzato con
        ''' 3-Trasferimento dei beni spediti-ad altro soggetto</param>
        ''' <param name="codiceIvaNuovoDestinatarioMerce">obbligatoria se campo precedente valorizzato con
        ''' 3-Trasferimento dei beni spediti-ad altro soggetto</param>
        Public Sub AggiungiCessioneCallOffStock(codiceStatoMembroDestinatarioMerce As String,
                                                codiceIvaDestinatarioMerce As String,
                                                tipoOperazione As EnTipoOperazione,
                                                codiceStatoMembroNuovoDestinatarioMerce As String,
                                                codiceIvaNuovoDestinatarioMerce As String)
            ' Call-off-stock transfers go to section 5 of a sales summary. The line carries no
            ' amount, so only the line counter moves. The new destination pair must be blank
            ' unless the operation is type 3, and for type 3 both values must be filled.
            ValidaTipoRiepilogo(False)

            If codiceStatoMembroDestinatarioMerce.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro del destinatario della merce deve avere lunghezza pari a 2 caratteri")
            End If

            ' IsNullOrWhiteSpace runs first, so Nothing is reported as missing rather than failing
            ' on .Length. The upper limit of 12 matches the field width.
            If String.IsNullOrWhiteSpace(codiceIvaDestinatarioMerce) OrElse codiceIvaDestinatarioMerce.Length > 12 Then
                Throw New ApplicationException("Codice IVA destinatario merce non compilato o con lunghezza superiore a 12 caratteri")
            End If

            If tipoOperazione = EnTipoOperazione.None Then
                Throw New ApplicationException("Tipo operazione non specificato")
            End If

            If tipoOperazione <> EnTipoOperazione.Trasferimento_beni_spediti_ad_altro_soggetto Then
                ' For types 1 and 2, whitespace-only values count as blank and are accepted.
                ' CampoTipoX then writes them as spaces.
                If Not String.IsNullOrWhiteSpace(codiceStatoMembroNuovoDestinatarioMerce) OrElse
                        Not String.IsNullOrWhiteSpace(codiceIvaNuovoDestinatarioMerce) Then
                    Throw New ApplicationException("La compilazione dei campi 'codice stato membro/codice IVA nuovo destinatario merce non deve essere effettuata se il tipo operazione è diverso da 'Trasferimento_beni_spediti_ad_altro_soggetto'")
                End If
            Else
                ' For type 3 the state code is read through .Length directly, so Nothing fails
                ' here without this message.
                If codiceStatoMembroNuovoDestinatarioMerce.Length <> 2 Then
                    Throw New ApplicationException("Il codice stato membro del nuovo destinatario della merce deve avere lunghezza pari a 2 caratteri")
                End If

                If String.IsNullOrWhiteSpace(codiceIvaNuovoDestinatarioMerce) OrElse codiceIvaNuovoDestinatarioMerce.Length > 12 Then
                    Throw New ApplicationException("Codice IVA nuovo destinatario merce non compilato o con lunghezza superiore a 12 caratteri")
                End If
            End If

            ' TipoOperazione is written as the digit of the enum value, for example "3". The
            ' declared widths add up to 29 characters.
            Dim record = New RecordSezione5Vendite With {
                .CodiceStatoMembroDestinatarioMerce = New CampoTipoX(2) With {.Valore = codiceStatoMembroDestinatarioMerce},
                .CodiceIvaDestinatarioMerce = New CampoTipoX(12) With {.Valore = codiceIvaDestinatarioMerce},
                .TipoOperazione = New CampoTipoX(1) With {.Valore = CStr(CInt(tipoOperazione))},
                .CodiceStatoMembroNuovoDestinatarioMerce = New CampoTipoX(2) With {.Valore = codiceStatoMembroNuovoDestinatarioMerce},
                .CodiceIvaNuovoDestinatarioMerce = New CampoTipoX(12) With {.Valore = codiceIvaNuovoDestinatarioMerce}
                }

            ' No total is kept for section 5. The frontespizio reports only its line count, and
            ' only on sales summaries.
            _ContatoreRecordSezione5 += 1
            _Records.Add(GetParteFissa(5, _ContatoreRecordSezione5) & record.GetOutput())
        End Sub

#End Region

#Region "Acquisti"

        ''' <summary>
        ''' Inserisce un acquisto di beni registrato nel periodo
        ''' </summary>
        ''' <param name="codiceNomenclaturaCombinataMerce">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="massaNettaKg">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="quantitaUMSupplementare">Obbligatorio se periodicità mensile, in presenza di unità di misura supplementare (static)</param>
        ''' <param name="valoreStatisticoEuro">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="condizioniConsegna">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="modoTrasporto">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="codicePaeseProvenienza">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="codicePaeseOrigineMerce">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="codiceProvinciaDestinazioneMerce">Obbligatorio se periodicità mensile (static)</param>
        ''' <param name="codiceNaturaTransazioneB">Obbligatoriamente valido in conformità alle tabelle di compatibilità dei codici naturale della
        ''' transazione A e B rispetto al tipo cessione/acquisizione solo se periodicità mensile (static)</param>
        Public Sub AggiungiAcquistoDiBeniRegistratoNelPeriodo(codiceStatoMembroFornitore As String,
                                                              codiceIvaFornitore As String,
                                                              ammontareOperazioniEuro As Long,
                                                              ammontareOperazioniInValuta As Long?,
                                                              codiceNaturaTransazioneA As Integer?,
                                                              codiceNomenclaturaCombinataMerce As Integer?,
                                                              massaNettaKg As Long?,
                                                              quantitaUMSupplementare As Long?,
                                                              valoreStatisticoEuro As Long?,
                                                              condizioniConsegna As EnCondizioniConsegna,
                                                              modoTrasporto As EnModoTrasporto,
                                                              codicePaeseProvenienza As String,
                                                              codicePaeseOrigineMerce As String,
                                                              codiceProvinciaDestinazioneMerce As String,
                                                              codiceNaturaTransazioneB As Integer?)
            ' The purchase counterpart of the goods sale. It adds an optional amount in currency
            ' and uses provenance country, origin country and destination province in place of the
            ' sale's fields. Validation order and the monthly block follow the same rules. The
            ' currency amount is written for both periodicities when given, and as blanks when
            ' Nothing.
            ValidaTipoRiepilogo(True)

            If codiceStatoMembroFornitore.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro del fornitore deve avere lunghezza pari a 2 caratteri")
            End If

            If codiceIvaFornitore.Length < 2 OrElse codiceIvaFornitore.Length > 12 Then
                Throw New ApplicationException("Il codice IVA del fornitore deve avere una lunghezza compresa tra 2 e 12 caratteri")
            End If

            If ammontareOperazioniEuro < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni non può essere negativo")
            End If

            ' The currency amount is optional. When present it must be zero or more.
            If ammontareOperazioniInValuta IsNot Nothing AndAlso ammontareOperazioniInValuta.Value < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni in valuta non può essere negativo")
            End If

            If codiceNomenclaturaCombinataMerce IsNot Nothing AndAlso codiceNomenclaturaCombinataMerce.Value <= 0 Then
                Throw New ApplicationException("Codice nomenclatura combinata merce non valido")
            End If

            If codiceNaturaTransazioneA IsNot Nothing AndAlso Not NaturaTransazioneACodiciAccettati.Contains(codiceNaturaTransazioneA.Value) Then
                Throw New ApplicationException("Codice natura transazione A non valido")
            End If

            If _Mese IsNot Nothing Then
                If codiceNomenclaturaCombinataMerce Is Nothing Then
                    Throw New ApplicationException("Necessario specifcare la nomenclatura combinata merce sulle dichiarazioni mensili")
                End If

                If massaNettaKg Is Nothing Then
                    Throw New ApplicationException("Massa netta (kg) non specificata")
                End If
                If massaNettaKg.Value <= 0 Then
                    Throw New ApplicationException("Massa netta (kg) non valida (minore o uguale a zero)")
                End If

                If codiceNaturaTransazioneA Is Nothing Then
                    Throw New ApplicationException("Codice natura transazione A non specificato")
                End If

                If quantitaUMSupplementare IsNot Nothing AndAlso quantitaUMSupplementare.Value < 0 Then
                    Throw New ApplicationException("Quantità in UM supplementare non valida (minore o uguale a zero)")
                End If

                If valoreStatisticoEuro Is Nothing OrElse valoreStatisticoEuro.Value <= 0 Then
                    Throw New ApplicationException("Valore statistico in euro non specificato o minore/uguale a zero")
                End If

                If condizioniConsegna = EnCondizioniConsegna.None Then
                    Throw New ApplicationException("Condizioni di consegna non specificate")
                End If

                If modoTrasporto = EnModoTrasporto.None Then
                    Throw New ApplicationException("Modo di trasporto non specificato")
                End If

                ' On monthly declarations, provenance country, origin country and destination
                ' province must each be exactly two characters.
                If codicePaeseProvenienza.Length <> 2 Then
                    Throw New ApplicationException("Il codice del paese di destinazione deve avere lunghezza pari a 2 caratteri")
                End If

                If codicePaeseOrigineMerce.Length <> 2 Then
                    Throw New ApplicationException("Il codice del paese di origine della merce deve avere lunghezza pari a 2 caratteri")
                End If

                If codiceProvinciaDestinazioneMerce.Length <> 2 Then
                    Throw New ApplicationException("Il codice della provincia di origine della merce deve avere lunghezza pari a 2 caratteri")
                End If

                ' This is the same compatibility rule as for sales: B must be in the set for the
                ' validated A code, or else be Nothing.
                If codiceNaturaTransazioneB IsNot Nothing AndAlso Not NaturaTransazioneACodiciNaturaTransazioneBAccettati(codiceNaturaTransazioneA.Value).Contains(codiceNaturaTransazioneB.Value) Then
                    Throw New ApplicationException("Il codice della natura transazione B non è valido per il codice natura transazione A specificato")
                End If
            End If

            ' The euro amount is followed by the currency amount, which is left as Long?, so
            ' Nothing writes 13 spaces. The declared widths add up to 49 characters, or 91 on
            ' monthly declarations.
            Dim record = New RecordSezione1Acquisti With {
                .CodiceStatoMembroFornitore = New CampoTipoX(2) With {.Valore = codiceStatoMembroFornitore},
                .CodiceIvaFornitore = New CampoTipoX(12) With {.Valore = codiceIvaFornitore},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .AmmontareOperazioniInValuta = New CampoTipo9(13) With {.Valore = ammontareOperazioniInValuta},
                .CodiceNaturaTransazioneA = New CampoTipoX(1) With {.Valore = If(codiceNaturaTransazioneA Is Nothing, String.Empty, CStr(codiceNaturaTransazioneA.Value))},
                .CodiceNomenclaturaCombinataMerce = New CampoTipo9(8) With {.Valore = If(codiceNomenclaturaCombinataMerce Is Nothing, CType(Nothing, Long?), codiceNomenclaturaCombinataMerce)}
            }
            If _Mese IsNot Nothing Then
                record.MassaNettaKg = New CampoTipo9(10) With {.Valore = massaNettaKg.Value}
                record.QuantitaUMSupplementare = New CampoTipo9(10) With {.Valore = quantitaUMSupplementare}
                record.ValoreStatisticoEuro = New CampoTipo9(13) With {.Valore = valoreStatisticoEuro.Value}
                record.CodiceCondizioniConsegna = New CampoTipoX(1) With {.Valore = EnCondizioniConsegnaToString(condizioniConsegna)}
                record.CodiceModoTrasporto = New CampoTipo9(1) With {.Valore = CInt(modoTrasporto)}
                record.CodicePaeseProvenienza = New CampoTipoX(2) With {.Valore = codicePaeseProvenienza}
                record.CodicePaeseOrigineMerce = New CampoTipoX(2) With {.Valore = codicePaeseOrigineMerce}
                record.CodiceProvinciaDestinazioneMerce = New CampoTipoX(2) With {.Valore = codiceProvinciaDestinazioneMerce}
                record.CodiceNaturaTransazioneB = New CampoTipoX(1) With {.Valore = If(codiceNaturaTransazioneB Is Nothing, String.Empty, CStr(codiceNaturaTransazioneB.Value))}
            End If

            ' Purchases use the same section 1 counter and total as sales. ValidaTipoRiepilogo
            ' ensures that only one of the two kinds is ever added between initialisations.
            _ContatoreRecordSezione1 += 1
            _AmmontareOperazioniSezione1 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(1, _ContatoreRecordSezione1) & record.GetOutput(_Mese IsNot Nothing))
        End Sub

        ''' <summary>
        ''' Inserisce una rettifica di acquisto di beni registrata in un periodo precedente
        ''' </summary>
        ''' <param name="annoRiepilogoDaRettificareInFormatoAA">Anno in formato AA</param>
        ''' <param name="codiceStatoMembroFornitore"></param>
        ''' <param name="codiceIvaFornitore">Obbligatorio, a seconda dell'annualità, in presenza dei codici IVA attribuiti ai fornitori da stati terzi</param>
        ''' <param name="valoreStatisticoInEuro">obbligatorio solo se periodicità mensile (static)</param>
        Public Sub AggiungiRettificaAcquistoDiBeniPeriodoPrecedente(meseRiepilogoDaRettificare As Integer?,
                                                                    trimestreRiepilogoDaRettificare As Integer?,
                                                                    annoRiepilogoDaRettificareInFormatoAA As Integer,
                                                                    codiceStatoMembroFornitore As String,
                                                                    codiceIvaFornitore As String,
                                                                    ammontareOperazioniVariazioniConSegnoInEuro As Long,
                                                                    ammontareOperazioniVariazioniConSegnoInValuta As Long,
                                                                    codiceNaturaTransazioneA As Integer,
                                                                    codiceNomenclaturaCombinataMerce As Integer,
                                                                    valoreStatisticoInEuro As Long?)
            ' Records a change to a goods purchase of an earlier period in section 2. It carries
            ' both a signed euro variation and a signed currency variation. Only one sign
            ' character is written for both, so the two signs must agree. The corrected period
            ' follows the same month-or-quarter and two-digit-year rules as the sales correction.
            ValidaTipoRiepilogo(True)

            If annoRiepilogoDaRettificareInFormatoAA < 0 OrElse annoRiepilogoDaRettificareInFormatoAA > 99 Then
                Throw New ApplicationException("L'anno del riepilogo da rettificare deve essere compreso tra 0 e 99")
            End If

            If Not meseRiepilogoDaRettificare.HasValue Xor trimestreRiepilogoDaRettificare.HasValue Then
                Throw New ApplicationException("Specificare il mese o il trimestre del riepilogo da rettificare")
            End If

            If meseRiepilogoDaRettificare.HasValue Then
                If meseRiepilogoDaRettificare.Value < 1 OrElse meseRiepilogoDaRettificare.Value > 12 Then
                    Throw New ApplicationException("Il mese del riepilogo da rettificare deve essere compreso tra 1 e 12")
                End If
            End If
            If trimestreRiepilogoDaRettificare.HasValue Then
                If trimestreRiepilogoDaRettificare.Value < 1 OrElse trimestreRiepilogoDaRettificare.Value > 4 Then
                    Throw New ApplicationException("Il trimestre del riepilogo da rettificare deve essere compreso tra 1 e 4")
                End If
            End If

            If codiceStatoMembroFornitore.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro dell'acquirente deve avere lunghezza pari a 2 caratteri")
            End If

            If codiceIvaFornitore.Length < 2 OrElse codiceIvaFornitore.Length > 12 Then
                Throw New ApplicationException("Il codice IVA dell'acquirente deve avere una lunghezza compresa tra 2 e 12 caratteri")
            End If

            ' Zero counts as non-negative on both sides. Euro -100 with currency -80 passes; euro
            ' -100 with currency 0 throws; euro 0 with currency 50 passes. Only the euro sign is
            ' written, and both amounts are stored as absolute values.
            If (ammontareOperazioniVariazioniConSegnoInEuro >= 0) <> (ammontareOperazioniVariazioniConSegnoInValuta >= 0) Then
                Throw New ApplicationException("Segno ammontare in Euro non concorde a segno ammontare in valuta")
            End If

            If Not NaturaTransazioneACodiciAccettati.Contains(codiceNaturaTransazioneA) Then
                Throw New ApplicationException("Codice natura transazione A non valido")
            End If

            If codiceNomenclaturaCombinataMerce <= 0 Then
                Throw New ApplicationException("Codice nomenclatura combinata merce non valido")
            End If

            ' The statistical value is required when the corrected period is a month. It is
            ' emitted only when the current declaration is monthly.
            If meseRiepilogoDaRettificare.HasValue Then
                If valoreStatisticoInEuro Is Nothing OrElse valoreStatisticoInEuro.Value < 0 Then
                    Throw New ApplicationException("Necessario specifcare il valore statistico sulle rettifiche di dichiarazioni mensili")
                End If
            End If

            ' The record repeats the sales correction layout with an added currency field. The
            ' declared widths add up to 55 characters, or 68 on monthly declarations.
            Dim record = New RecordSezione2Acquisti With {
                .MeseRiepilogoDaRettificare = New CampoTipo9(2) With {.Valore = meseRiepilogoDaRettificare},
                .TrimestreRiepilogoDaRettificare = New CampoTipo9(1) With {.Valore = trimestreRiepilogoDaRettificare},
                .AnnoRiepilogoDaRettificare = New CampoTipo9(2) With {.Valore = annoRiepilogoDaRettificareInFormatoAA},
                .CodiceStatoMembroFornitore = New CampoTipoX(2) With {.Valore = codiceStatoMembroFornitore},
                .CodiceIvaFornitore = New CampoTipoX(12) With {.Valore = codiceIvaFornitore},
                .SegnoVariazioni = New CampoTipoX(1) With {.Valore = If(ammontareOperazioniVariazioniConSegnoInEuro >= 0, "+", "-")},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = Math.Abs(ammontareOperazioniVariazioniConSegnoInEuro)},
                .AmmontareOperazioniInValuta = New CampoTipo9(13) With {.Valore = Math.Abs(ammontareOperazioniVariazioniConSegnoInValuta)},
                .CodiceNaturaTransazioneA = New CampoTipoX(1) With {.Valore = CStr(codiceNaturaTransazioneA)},
                .CodiceNomenclaturaCombinataMerce = New CampoTipo9(8) With {.Valore = codiceNomenclaturaCombinataMerce}
                }
            If _Mese IsNot Nothing Then
                record.ValoreStatisticoEuro = New CampoTipo9(13) With {.Valore = valoreStatisticoInEuro}
            End If

            ' Only the signed euro variation enters the section 2 total; currency amounts are
            ' never summed.
            _ContatoreRecordSezione2 += 1
            _AmmontareOperazioniSezione2 += ammontareOperazioniVariazioniConSegnoInEuro
            _Records.Add(GetParteFissa(2, _ContatoreRecordSezione2) & record.GetOutput(_Mese IsNot Nothing))
        End Sub

        ''' <summary>
        ''' Inserisce un servizio acquistato registrato nel periodo
        ''' </summary>
        ''' <param name="codiceServizioClassificazioneCPA">Codice servizio classificazione CPA</param>
        ''' <param name="modalitaErogazione">obbligatoria solo per periodo di imposta dal 2015</param>
        ''' <param name="modalitaIncasso">obbligatoria solo per periodo di imposta dal 2015</param>
        ''' <param name="codicePaesePagamento">obbligatoria per periodo di imposta dal 2015</param>
        Public Sub AggiungiServizioAcquistatoNelPeriodo(codiceStatoMembroFornitore As String,
                                                        codiceIvaFornitore As String,
                                                        ammontareOperazioniEuro As Long,
                                                        ammontareOperazioniInValuta As Long?,
                                                        numeroFattura As String,
                                                        dataFattura As Date?,
                                                        codiceServizioClassificazioneCPA As Integer,
                                                        modalitaErogazione As EnModalitaErogazione,
                                                        modalitaIncasso As EnModalitaIncasso,
                                                        codicePaesePagamento As String)
            ' Purchased services go to section 3 of a purchase summary. They pass the purchase
            ' validator, whose rules depend on the declaration year rather than the invoice date.
            ' The invoice date may be Nothing, in which case it writes six spaces.
            ValidaTipoRiepilogo(True)

            ValidaDatiComuniSezioni3e4Acquisti(codiceStatoMembroFornitore, codiceIvaFornitore, ammontareOperazioniEuro, ammontareOperazioniInValuta, numeroFattura, dataFattura, codiceServizioClassificazioneCPA, modalitaErogazione, modalitaIncasso, codicePaesePagamento)
            Dim record = New RecordSezione3Acquisti With {
                .CodiceStatoMembroFornitore = New CampoTipoX(2) With {.Valore = codiceStatoMembroFornitore},
                .CodiceIvaFornitore = New CampoTipoX(12) With {.Valore = codiceIvaFornitore},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .AmmontareOperazioniInValuta = New CampoTipo9(13) With {.Valore = ammontareOperazioniInValuta},
                .NumeroFattura = New CampoTipoX(15) With {.Valore = numeroFattura},
                .DataFattura = New CampoTipoData() With {.Valore = dataFattura},
                .CodiceServizio = New CampoTipo9(6) With {.Valore = codiceServizioClassificazioneCPA},
                .ModalitaErogazione = New CampoTipoX(1) With {.Valore = EnModalitaErogazioneToString(modalitaErogazione)},
                .ModalitaIncasso = New CampoTipoX(1) With {.Valore = EnModalitaIncassoToString(modalitaIncasso)},
                .CodicePaesePagamento = New CampoTipoX(2) With {.Valore = codicePaesePagamento}
                }

            _ContatoreRecordSezione3 += 1
            _AmmontareOperazioniSezione3 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(3, _ContatoreRecordSezione3) & record.GetOutput())
        End Sub

        ''' <summary>
        ''' Inserisce una rettifica di servizio acquistato riferita ad un periodo precedente
        ''' </summary>
        ''' <param name="codiceSezioneDoganaleRegistrazioneElencoDaRettificare"></param>
        ''' <param name="annoRegistrazioneElencoDaRettificareInFormatoAA"></param>
        ''' <param name="protocolloElencoDaRettificare"></param>
        ''' <param name="progressivoSezione3ElencoDaRettificare"></param>
        ''' <param name="codiceServizioClassificazioneCPA">obbligatoria per imposta dal 2015</param>
        ''' <param name="modalitaErogazione">obbligatoria per imposta dal 2015</param>
        ''' <param name="modalitaIncasso">obbligatoria per imposta dal 2015</param>
        ''' <param name="codicePaesePagamento">obbligatoria per imposta 2015 e successivi</param>
        Public Sub AggiungiRettificaServizioAcquistatoPeriodoPrecedente(codiceSezioneDoganaleRegistrazioneElencoDaRettificare As Integer,
                                                                        annoRegistrazioneElencoDaRettificareInFormatoAA As Integer,
                                                                        protocolloElencoDaRettificare As Integer,
                                                                        progressivoSezione3ElencoDaRettificare As Integer,
                                                                        codiceStatoMembroFornitore As String,
                                                                        codiceIvaFornitore As String,
                                                                        ammontareOperazioniEuro As Long,
                                                                        ammontareOperazioniInValuta As Long?,
                                                                        numeroFattura As String,
                                                                        dataFattura As Date?,
                                                                        codiceServizioClassificazioneCPA As Integer,
                                                                        modalitaErogazione As EnModalitaErogazione,
                                                                        modalitaIncasso As EnModalitaIncasso,
                                                                        codicePaesePagamento As String)
            ' Corrects a purchased service of an earlier list. It uses the same four identifying
            ' checks as the sales correction, with digit-count limits of 6, 2, 6 and 5. The rest
            ' goes through the purchase validator, so the invoice date is not compared with the
            ' declaration period.
            ValidaTipoRiepilogo(True)

            If codiceSezioneDoganaleRegistrazioneElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Codice sezione doganale di registrazione dell'elenco da rettificare non specificato")
            End If

            If CStr(codiceSezioneDoganaleRegistrazioneElencoDaRettificare).Length > 6 Then
                Throw New ApplicationException("Il codice della sezione doganale di registrazione dell'elenco da rettificare non può avere lunghezza superiore ai 6 caratteri")
            End If

            If annoRegistrazioneElencoDaRettificareInFormatoAA < 0 OrElse annoRegistrazioneElencoDaRettificareInFormatoAA > 99 Then
                Throw New ApplicationException("L'anno di registrazione del riepilogo da rettificare deve essere compreso tra 0 e 99")
            End If

            If protocolloElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Protocollo elenco da rettificare non specificato")
            End If

            If CStr(protocolloElencoDaRettificare).Length > 6 Then
                Throw New ApplicationException("Il protocollo dell'elenco da rettificare non può avere lunghezza superiore ai 6 caratteri")
            End If

            If progressivoSezione3ElencoDaRettificare <= 0 Then
                Throw New ApplicationException("Progressivo sezione 3 dell'elenco da rettificare non specificato")
            End If

            If CStr(progressivoSezione3ElencoDaRettificare).Length > 5 Then
                Throw New ApplicationException("Il progressivo della sezione 3 dell'elenco da rettificare non può avere lunghezza superiore ai 5 caratteri")
            End If

            ValidaDatiComuniSezioni3e4Acquisti(codiceStatoMembroFornitore, codiceIvaFornitore, ammontareOperazioniEuro, ammontareOperazioniInValuta, numeroFattura, dataFattura, codiceServizioClassificazioneCPA, modalitaErogazione, modalitaIncasso, codicePaesePagamento)
            ' Four identifying fields precede the section 3 purchase layout. The declared widths
            ' add up to 90 characters.
            Dim record = New RecordSezione4Acquisti With {
                .CodiceSezioneDoganaleRegistrazioneElencoDaRettificare = New CampoTipo9(6) With {.Valore = codiceSezioneDoganaleRegistrazioneElencoDaRettificare},
                .AnnoRegistrazioneElencoDaRettificare = New CampoTipo9(2) With {.Valore = annoRegistrazioneElencoDaRettificareInFormatoAA},
                .ProtocolloElencoDaRettificare = New CampoTipo9(6) With {.Valore = protocolloElencoDaRettificare},
                .ProgressivoSezione3DaRettificare = New CampoTipo9(5) With {.Valore = progressivoSezione3ElencoDaRettificare},
                .CodiceStatoMembroFornitore = New CampoTipoX(2) With {.Valore = codiceStatoMembroFornitore},
                .CodiceIvaFornitore = New CampoTipoX(12) With {.Valore = codiceIvaFornitore},
                .AmmontareOperazioniEuro = New CampoTipo9(13) With {.Valore = ammontareOperazioniEuro},
                .AmmontareOperazioniInValuta = New CampoTipo9(13) With {.Valore = ammontareOperazioniInValuta},
                .NumeroFattura = New CampoTipoX(15) With {.Valore = numeroFattura},
                .DataFattura = New CampoTipoData() With {.Valore = dataFattura},
                .CodiceServizio = New CampoTipo9(6) With {.Valore = codiceServizioClassificazioneCPA},
                .ModalitaErogazione = New CampoTipoX(1) With {.Valore = EnModalitaErogazioneToString(modalitaErogazione)},
                .ModalitaIncasso = New CampoTipoX(1) With {.Valore = EnModalitaIncassoToString(modalitaIncasso)},
                .CodicePaesePagamento = New CampoTipoX(2) With {.Valore = codicePaesePagamento}
            }

            ' The amount is non-negative, because the validator refuses negatives. It is added to
            ' the section 4 total unchanged.
            _ContatoreRecordSezione4 += 1
            _AmmontareOperazioniSezione4 += ammontareOperazioniEuro
            _Records.Add(GetParteFissa(4, _ContatoreRecordSezione4) & record.GetOutput())
        End Sub

        ''' <summary>
        ''' Year-dependent rules read _Anno, the declaration year. Before 2015 the invoice number
        ''' and date are mandatory; from 2015 the delivery and collection modes are mandatory.
        ''' Before 2022 the supplier VAT code and payment country are mandatory; afterwards they may
        ''' be blank, but must still have a valid length when given.
        ''' </summary>
        Private Sub ValidaDatiComuniSezioni3e4Acquisti(codiceStatoMembroFornitore As String,
                                                       codiceIvaFornitore As String,
                                                       ammontareOperazioniEuro As Long,
                                                       ammontareOperazioniInValuta As Long?,
                                                       numeroFattura As String,
                                                       dataFattura As Date?,
                                                       codiceServizioClassificazioneCPA As Integer,
                                                       modalitaErogazione As EnModalitaErogazione,
                                                       modalitaIncasso As EnModalitaIncasso,
                                                       codicePaesePagamento As String)
            If codiceStatoMembroFornitore.Length <> 2 Then
                Throw New ApplicationException("Il codice stato membro del fornitore deve avere lunghezza pari a 2 caratteri")
            End If

            ' For a 2021 declaration an empty VAT code throws. For 2022 it passes and the field
            ' writes 12 spaces; a non-blank code is still held to 2 to 12 characters.
            If _Anno < 2022 AndAlso String.IsNullOrWhiteSpace(codiceIvaFornitore) Then
                Throw New ApplicationException("Codice IVA fornitore non specificato")
            End If
            If Not String.IsNullOrWhiteSpace(codiceIvaFornitore) Then
                If codiceIvaFornitore.Length < 2 OrElse codiceIvaFornitore.Length > 12 Then
                    Throw New ApplicationException("Il codice IVA del fornitore deve avere una lunghezza compresa tra 2 e 12 caratteri")
                End If
            End If

            If ammontareOperazioniEuro < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni non può essere negativo")
            End If

            If ammontareOperazioniInValuta IsNot Nothing AndAlso ammontareOperazioniInValuta.Value < 0 Then
                Throw New ApplicationException("L'ammontare delle operazioni in valuta non può essere negativo")
            End If

            If _Anno.Value < 2015 Then
                If String.IsNullOrWhiteSpace(numeroFattura) Then
                    Throw New ApplicationException("Numero fattura non specificato")
                End If
                ' The date is Date? here, so both Nothing and Date.MinValue count as missing.
                If dataFattura Is Nothing OrElse dataFattura.Value = Date.MinValue Then
                    Throw New ApplicationException("Data fattura non specificata")
                End If
            End If
            ' This length check tolerates Nothing, because from 2015 the invoice number may be
            ' omitted altogether.
            If numeroFattura IsNot Nothing AndAlso numeroFattura.Length > 15 Then
                Throw New ApplicationException("Il numero fattura non può avere lunghezza superiore ai 15 caratteri")
            End If

            If codiceServizioClassificazioneCPA <= 0 Then
                Throw New ApplicationException("Codice servizio classificazione CPA non specificato")
            End If

            If CStr(codiceServizioClassificazioneCPA).Length > 6 Then
                Throw New ApplicationException("Il codice servizio classificazione CPA non può avere lunghezza superiore ai 6 caratteri")
            End If

            If _Anno.Value >= 2015 Then
                If modalitaErogazione = EnModalitaErogazione.None Then
                    Throw New ApplicationException("Modalità di erogazione servizio non specificata")
                End If

                If modalitaIncasso = EnModalitaIncasso.None Then
                    Throw New ApplicationException("Modalità di incasso non specificata")
                End If
            End If

            If _Anno < 2022 AndAlso String.IsNullOrWhiteSpace(codicePaesePagamento) Then
                Throw New ApplicationException("Codice paese pagamento non specificato")
            End If
            ' A blank payment country passes only when the year rule above allows it. Any other
            ' value must be exactly two characters.
            If Not String.IsNullOrWhiteSpace(codicePaesePagamento) AndAlso codicePaesePagamento.Length <> 2 Then
                Throw New ApplicationException("Il codice del paese di pagamento deve avere lunghezza pari a 2 caratteri")
            End If
        End Sub

#End Region

#Region "Salvataggio"

        ''' <summary>
        ''' Salva il file con estensione standard per le comunicazioni doganali e telematiche
        ''' </summary>
        ''' <param name="outputPath"></param>
        ''' <returns>Percorso completo del file salvato</returns>
        Public Function SalvaPerPresentazioneInDogana(outputPath As String, sovrascriviFileEsistente As Boolean) As String
            ' Uses the fixed file name "SCAMBI.CEE" in the given folder. A second save to the same
            ' folder throws unless overwriting is allowed.
            Return Salva(outputPath, "SCAMBI.CEE", sovrascriviFileEsistente)
        End Function

        ''' <summary>
        ''' Salva il file con estensione standard per la comunicazione telematica
        ''' </summary>
        ''' <param name="outputPath"></param>
        ''' <param name="codiceUtenteAbilitato">Obbligatorio per Comunicazione telematica (static format: 9999)</param>
        ''' <param name="dataTrasmissioneFlusso">Obbligatorio per Comunicazione telematica</param>
        ''' <param name="progressivoInvioGiornaliero">Obbligatorio per Comunicazione telematica (static)</param>
        ''' <returns>Percorso completo del file salvato</returns>
        Public Function SalvaPerPresentazioneTelematica(codiceUtenteAbilitato As String,
                                                        dataTrasmissioneFlusso As Date,
                                                        progressivoInvioGiornaliero As String,
                                                        outputPath As String,
                                                        sovrascriviFileEsistente As Boolean) As String
            ' Both lengths are checked before any file work, so a wrong code never creates a file.
            ' The 4-character user code, the month and day of transmission and the 2-character
            ' progressive together form the file name.
            If codiceUtenteAbilitato.Length <> 4 Then
                Throw New ApplicationException("Il codice identificatico dell'utente abilitato deve avere lunghezza pari a 4 caratteri")
            End If

            If progressivoInvioGiornaliero.Length <> 2 Then
                Throw New ApplicationException("Il progressivo di invio giornaliero deve avere lunghezza pari a 2 caratteri")
            End If

            ' The invariant culture keeps MMdd as plain digits. For example, user code "AB12" on 7
            ' March with progressive "01" gives "AB120307.I01".
            Dim nomeFile = $"{codiceUtenteAbilitato}{dataTrasmissioneFlusso.ToString("MMdd", CultureInfo.InvariantCulture)}.I{progressivoInvioGiornaliero}"
            Return Salva(outputPath, nomeFile, sovrascriviFileEsistente)
        End Function

        ''' <summary>
        ''' Builds the frontespizio from the stored header and the accumulated counters and totals,
        ''' so it reflects exactly the lines added since the last initialisation. It can be called
        ''' again after more lines are added. The two named variants only choose the file name
        ''' passed here. The output folder must already exist.
        ''' </summary>
        Public Function Salva(outputPath As String, nomeFile As String, sovrascriviFileEsistente As Boolean) As String
            Dim dataAttuale = DateTime.Now


            Dim frontespizio = New RecordFrontespizio()

            With frontespizio
                .TipoRiepilogo.Valore = EnTipoRiepilogoToString(_TipoRiepilogo.Value)
                ' Only the last two digits of the year go into the 2-digit field. For example,
                ' 2023 becomes 23 and 2005 becomes 5.
                .Anno.Valore = _Anno.Value Mod 100

                ' The periodicity letter and the period number come from whichever of month or
                ' quarter is set. Month 11 writes "M" and 11; quarter 3 writes "T" and 3.
                If _Mese IsNot Nothing Then
                    .Periodicita.Valore = "M"
                    .Periodo.Valore = _Mese
                ElseIf _Trimestre IsNot Nothing Then
                    .Periodicita.Valore = "T"
                    .Periodo.Valore = _Trimestre
                Else
                    Throw New ApplicationException("Periodo dichiarazione non specificato")
                End If

                .PartitaIvaSoggettoObbligato.Valore = _PartitaIvaSoggettoObbligato
                ' Both enums are written by numeric value into one-digit fields, for example 9 for
                ' the last member of each.
                .ContenutoElenchi.Valore = CInt(_ContenutoElenchi.Value)
                .CasiParticolari.Valore = CInt(_CasiParticolari.Value)
                .PartitaIvaSoggettoDelegato.Valore = _PartitaIvaSoggettoDelegato

                .NumeroRigheDettaglioSezione1.Valore = _ContatoreRecordSezione1
                ' Totals for sections 1, 3 and 4 are unsigned 13-digit fields. The section 2 total
                ' goes into Campo17, which encodes a negative sign in its last character.
                .AmmontareComplessivoOperazioniSezione1.Valore = _AmmontareOperazioniSezione1

                .NumeroRigheDettaglioSezione2.Valore = _ContatoreRecordSezione2
                .AmmontareComplessivoOperazioniSezione2.Valore = _AmmontareOperazioniSezione2

                .NumeroRigheDettaglioSezione3.Valore = _ContatoreRecordSezione3
                .AmmontareComplessivoOperazioniSezione3.Valore = _AmmontareOperazioniSezione3

                .NumeroRigheDettaglioSezione4.Valore = _ContatoreRecordSezione4
                .AmmontareComplessivoOperazioniSezione4.Valore = _AmmontareOperazioniSezione4

                ' The section 5 count is assigned even for purchase summaries.
                ' RecordFrontespizio.GetOutput leaves it out when the type is "A".
                .NumeroRigheDettaglioSezione5.Valore = _ContatoreRecordSezione5
            End With

            ' The file starts with the prefix carrying record type 0 and progressive 0, then the
            ' frontespizio and a CRLF, then the detail lines joined by CRLF in the order they were
            ' added. No CRLF follows the last detail line. With no detail lines the file ends with
            ' a single CRLF, since joining an empty list yields an empty string.
            Dim contenuto = GetParteFissa(0, 0) & frontespizio.GetOutput() & vbCrLf & String.Join(vbCrLf, _Records)

            Dim destinationFileName = nomeFile
            ' This is checked only after the content has been built. A missing folder raises
            ' ApplicationException and is never created.
            If Not IO.Directory.Exists(outputPath) Then
                Throw New ApplicationException("Cartella di output inesistente")
            End If

            destinationFileName = IO.Path.Combine(outputPath, destinationFileName)

            ' If the file exists and overwriting is off, nothing is written. Otherwise
            ' WriteAllText creates the file or replaces it whole, and the full path is returned.
            If IO.File.Exists(destinationFileName) AndAlso Not sovrascriviFileEsistente Then
                Throw New ApplicationException($"Il file {destinationFileName} esiste già. Impossibile continuare.")
            Else
                ' Encoding.ASCII replaces every character outside the ASCII range with "?", so
                ' accented letters in free-text fields do not survive in the file.
                IO.File.WriteAllText(destinationFileName, contenuto, System.Text.Encoding.ASCII)
                Return destinationFileName
            End If
        End Function

#End Region

#Region "Record"

        ''' <summary>
        ''' Fields are written in declaration order. The initialisers fix the widths, and
        ''' GetParteFissa replaces each field with a new one of the same width.
        ''' </summary>
        Private Class RecordParteFissa
            Public CampoFisso As CampoTipoX = New CampoTipoX(5)
            Public PartitaIvaPresentatore As CampoTipo9 = New CampoTipo9(11)
            Public NumeroRiferimentoElenco As CampoTipo9 = New CampoTipo9(6)
            Public TipoRecord As CampoTipo9 = New CampoTipo9(1)
            Public NumeroProgressivoRigaDettaglioSezione As CampoTipo9 = New CampoTipo9(5)

            Public Function GetOutput() As String
                Dim out = String.Empty
                out &= CampoFisso.ValoreFormattato
                out &= PartitaIvaPresentatore.ValoreFormattato
                out &= NumeroRiferimentoElenco.ValoreFormattato
                out &= TipoRecord.ValoreFormattato
                out &= NumeroProgressivoRigaDettaglioSezione.ValoreFormattato
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Dimensione is fixed at construction, and callers set only Valore. Because Valore starts
        ''' as an empty string, a field that is never set still writes its full width in spaces.
        ''' </summary>
        Private Class CampoTipoX
            Private Dimensione As Integer
            Public Valore As String = String.Empty

            Public Sub New(dimensione As Integer)
                Me.Dimensione = dimensione
            End Sub

            Public ReadOnly Property ValoreFormattato As String
                Get
                    ' PadRight followed by Substring always yields exactly Dimensione characters.
                    ' A shorter value is padded on the right with spaces, and a longer one is cut
                    ' without any error. For example, "AB" in a 12-wide field becomes "AB" plus 10
                    ' spaces. Nothing is written as an empty value, all spaces.
                    Return If(Valore, String.Empty).PadRight(Dimensione).Substring(0, Dimensione)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A six-character date in day, month, two-digit-year order using the invariant culture: 7
        ''' March 2023 gives "070323". Nothing gives six spaces, which is how purchase services
        ''' without an invoice date stay blank.
        ''' </summary>
        Private Class CampoTipoData
            Public Valore As Date? = Nothing

            Public ReadOnly Property ValoreFormattato As String
                Get
                    If Valore IsNot Nothing Then
                        Return Valore.Value.ToString("ddMMyy", CultureInfo.InvariantCulture)
                    Else
                        Return Space(6)
                    End If
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A numeric field of fixed length. When Valore is Nothing, Space(Lunghezza) is written,
        ''' which is how optional numbers stay blank. Otherwise the text comes from
        ''' NumberUtils.GetFormattedLong with False and the length. Integer and nullable Integer
        ''' values widen to Long? on assignment.
        ''' </summary>
        Private Class CampoTipo9
            Private Lunghezza As Integer
            Public Valore As Long? = Nothing

            Public Sub New(lunghezza As Integer)
                Me.Lunghezza = lunghezza
            End Sub

            Public ReadOnly Property ValoreFormattato As String
                Get
                    If Valore IsNot Nothing Then
                        Return NumberUtils.GetFormattedLong(Valore.Value, False, Lunghezza)
                    Else
                        Return Space(Lunghezza)
                    End If
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A signed 13-character amount, used only for the section 2 total, which can be negative.
        ''' The absolute value is formatted the same way CampoTipo9 formats numbers. For a negative
        ''' value the last character is replaced by a letter: 0 becomes p, 1 becomes q, up to 9
        ''' becoming y. Nothing writes 13 spaces.
        ''' </summary>
        Private Class Campo17
            Private Const LUNGHEZZA As Integer = 13
            Public Valore As Long? = Nothing

            Public ReadOnly Property ValoreFormattato As String
                Get
                    If Valore IsNot Nothing Then
                        Dim ultimoCarattere As Char
                        Dim base = NumberUtils.GetFormattedLong(Math.Abs(Valore.Value), False, LUNGHEZZA)
                        If Valore >= 0 Then
                            ' Zero and positive values keep their formatted text unchanged. For a
                            ' total of -1234 whose formatted text ends in "4", that final "4" is
                            ' written as "t".
                            ultimoCarattere = base(12)
                        Else
                            ' On negative values, a final character that is not a digit has no
                            ' letter and raises ApplicationException.
                            Select Case base(12)
                                Case "0"c
                                    ultimoCarattere = "p"c
                                Case "1"c
                                    ultimoCarattere = "q"c
                                Case "2"c
                                    ultimoCarattere = "r"c
                                Case "3"c
                                    ultimoCarattere = "s"c
                                Case "4"c
                                    ultimoCarattere = "t"c
                                Case "5"c
                                    ultimoCarattere = "u"c
                                Case "6"c
                                    ultimoCarattere = "v"c
                                Case "7"c
                                    ultimoCarattere = "w"c
                                Case "8"c
                                    ultimoCarattere = "x"c
                                Case "9"c
                                    ultimoCarattere = "y"c
                                Case Else
                                    Throw New ApplicationException($"Carattere '{base(12)}' gestito")
                            End Select
                        End If
                        ' Writes the first 12 characters of the formatted absolute value, followed
                        ' by the final character, which is replaced only for negative values.
                        Return base.Substring(0, 12) & ultimoCarattere
                    Else
                        Return Space(LUNGHEZZA)
                    End If
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The header written after the prefix with record type 0. The declared widths add up to
        ''' 107 characters for sales and 102 for purchases, because the section 5 count is written
        ''' only when the type is not "A". Salva fills every field before GetOutput is called.
        ''' </summary>
        Private Class RecordFrontespizio
            Public TipoRiepilogo As CampoTipoX = New CampoTipoX(1)
            Public Anno As CampoTipo9 = New CampoTipo9(2)
            Public Periodicita As CampoTipoX = New CampoTipoX(1)
            Public Periodo As CampoTipo9 = New CampoTipo9(2)
            Public PartitaIvaSoggettoObbligato As CampoTipo9 = New CampoTipo9(11)
            Public ContenutoElenchi As CampoTipo9 = New CampoTipo9(1)
            Public CasiParticolari As CampoTipo9 = New CampoTipo9(1)
            Public PartitaIvaSoggettoDelegato As CampoTipo9 = New CampoTipo9(11)
            Public NumeroRigheDettaglioSezione1 As CampoTipo9 = New CampoTipo9(5)
            Public AmmontareComplessivoOperazioniSezione1 As CampoTipo9 = New CampoTipo9(13)
            Public NumeroRigheDettaglioSezione2 As CampoTipo9 = New CampoTipo9(5)
            Public AmmontareComplessivoOperazioniSezione2 As Campo17 = New Campo17()
            Public NumeroRigheDettaglioSezione3 As CampoTipo9 = New CampoTipo9(5)
            Public AmmontareComplessivoOperazioniSezione3 As CampoTipo9 = New CampoTipo9(13)
            Public NumeroRigheDettaglioSezione4 As CampoTipo9 = New CampoTipo9(5)
            Public AmmontareComplessivoOperazioniSezione4 As CampoTipo9 = New CampoTipo9(13)
            Public NumeroRigheDettaglioSezione5 As CampoTipo9 = New CampoTipo9(5)

            Public Function GetOutput() As String
                Dim out As String = String.Empty

                out &= TipoRiepilogo.ValoreFormattato
                out &= Anno.ValoreFormattato
                out &= Periodicita.ValoreFormattato
                out &= Periodo.ValoreFormattato
                out &= PartitaIvaSoggettoObbligato.ValoreFormattato
                out &= ContenutoElenchi.ValoreFormattato
                out &= CasiParticolari.ValoreFormattato
                out &= PartitaIvaSoggettoDelegato.ValoreFormattato
                out &= NumeroRigheDettaglioSezione1.ValoreFormattato
                out &= AmmontareComplessivoOperazioniSezione1.ValoreFormattato
                out &= NumeroRigheDettaglioSezione2.ValoreFormattato
                out &= AmmontareComplessivoOperazioniSezione2.ValoreFormattato
                out &= NumeroRigheDettaglioSezione3.ValoreFormattato
                out &= AmmontareComplessivoOperazioniSezione3.ValoreFormattato
                out &= NumeroRigheDettaglioSezione4.ValoreFormattato
                out &= AmmontareComplessivoOperazioniSezione4.ValoreFormattato
                ' TipoRiepilogo.Valore holds the "C" or "A" set by Salva. For "A", the 5-character
                ' section 5 count is left out of the output.
                If TipoRiepilogo.Valore <> "A" Then
                    out &= NumeroRigheDettaglioSezione5.ValoreFormattato
                End If

                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 1 sales layout: 36 characters of declared widths for every periodicity, plus a
        ''' 42-character statistical block when dichiarazioneMensile is True, 78 in all. The flag,
        ''' not whether the fields were filled, decides whether the block is written.
        ''' </summary>
        Private Class RecordSezione1Vendite
            Public CodiceStatoMembroAcquirente As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaAcquirente As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public CodiceNaturaTransazioneA As CampoTipoX = New CampoTipoX(1)
            Public CodiceNomenclaturaCombinataMerce As CampoTipo9 = New CampoTipo9(8)
            Public MassaNettaKg As CampoTipo9 = New CampoTipo9(10)
            Public UnitaSupplementari As CampoTipo9 = New CampoTipo9(10)
            Public ValoreStatisticoEuro As CampoTipo9 = New CampoTipo9(13)
            Public CodiceCondizioniConsegna As CampoTipoX = New CampoTipoX(1)
            Public CodiceModoTrasporto As CampoTipo9 = New CampoTipo9(1)
            Public CodicePaeseDestinazione As CampoTipoX = New CampoTipoX(2)
            Public CodiceProvinciaOrigineMerce As CampoTipoX = New CampoTipoX(2)
            Public CodiceNaturaTransazioneB As CampoTipoX = New CampoTipoX(1)
            Public CodicePaeseDiOrigineMerce As CampoTipoX = New CampoTipoX(2)

            Public Function GetOutput(dichiarazioneMensile As Boolean) As String
                Dim out As String = String.Empty
                out &= CodiceStatoMembroAcquirente.ValoreFormattato
                out &= CodiceIvaAcquirente.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= CodiceNaturaTransazioneA.ValoreFormattato
                out &= CodiceNomenclaturaCombinataMerce.ValoreFormattato
                If dichiarazioneMensile Then
                    out &= MassaNettaKg.ValoreFormattato
                    out &= UnitaSupplementari.ValoreFormattato
                    out &= ValoreStatisticoEuro.ValoreFormattato
                    out &= CodiceCondizioniConsegna.ValoreFormattato
                    out &= CodiceModoTrasporto.ValoreFormattato
                    out &= CodicePaeseDestinazione.ValoreFormattato
                    out &= CodiceProvinciaOrigineMerce.ValoreFormattato
                    out &= CodiceNaturaTransazioneB.ValoreFormattato
                    out &= CodicePaeseDiOrigineMerce.ValoreFormattato

                End If
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 2 sales layout: 42 characters of declared widths, plus the 13-character
        ''' statistical value on monthly declarations, for 55 in all.
        ''' </summary>
        Private Class RecordSezione2Vendite
            Public MeseRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public TrimestreRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(1)
            Public AnnoRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public CodiceStatoMembroAcquirente As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaAcquirente As CampoTipoX = New CampoTipoX(12)
            Public SegnoVariazioni As CampoTipoX = New CampoTipoX(1)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public CodiceNaturaTransazioneA As CampoTipoX = New CampoTipoX(1)
            Public CodiceNomenclaturaCombinataMerce As CampoTipo9 = New CampoTipo9(8)
            Public ValoreStatisticoEuro As CampoTipo9 = New CampoTipo9(13)

            Public Function GetOutput(dichiarazioneMensile As Boolean) As String
                Dim out As String = String.Empty

                out &= MeseRiepilogoDaRettificare.ValoreFormattato
                out &= TrimestreRiepilogoDaRettificare.ValoreFormattato
                out &= AnnoRiepilogoDaRettificare.ValoreFormattato
                out &= CodiceStatoMembroAcquirente.ValoreFormattato
                out &= CodiceIvaAcquirente.ValoreFormattato
                out &= SegnoVariazioni.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= CodiceNaturaTransazioneA.ValoreFormattato
                out &= CodiceNomenclaturaCombinataMerce.ValoreFormattato
                If dichiarazioneMensile Then
                    out &= ValoreStatisticoEuro.ValoreFormattato
                End If

                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 3 sales layout: a fixed 58 characters for both periodicities, with the invoice
        ''' date as a 6-character ddMMyy field.
        ''' </summary>
        Private Class RecordSezione3Vendite
            Public CodiceStatoMembroAcquirente As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaAcquirente As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public NumeroFattura As CampoTipoX = New CampoTipoX(15)
            Public DataFattura As CampoTipoData = New CampoTipoData()
            Public CodiceServizio As CampoTipo9 = New CampoTipo9(6)
            Public ModalitaErogazione As CampoTipoX = New CampoTipoX(1)
            Public ModalitaIncasso As CampoTipoX = New CampoTipoX(1)
            Public CodicePaesePagamento As CampoTipoX = New CampoTipoX(2)

            Public Function GetOutput() As String
                Dim out As String = String.Empty
                out &= CodiceStatoMembroAcquirente.ValoreFormattato
                out &= CodiceIvaAcquirente.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= NumeroFattura.ValoreFormattato
                out &= DataFattura.ValoreFormattato
                out &= CodiceServizio.ValoreFormattato
                out &= ModalitaErogazione.ValoreFormattato
                out &= ModalitaIncasso.ValoreFormattato
                out &= CodicePaesePagamento.ValoreFormattato
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 4 sales layout: the four identifying fields of the corrected list take 19
        ''' characters and precede the section 3 layout, 77 characters in all.
        ''' </summary>
        Private Class RecordSezione4Vendite
            Public CodiceSezioneDoganaleRegistrazioneElencoDaRettificare As CampoTipo9 = New CampoTipo9(6)
            Public AnnoRegistrazioneElencoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public ProtocolloElencoDaRettificare As CampoTipo9 = New CampoTipo9(6)
            Public ProgressivoSezione3DaRettificare As CampoTipo9 = New CampoTipo9(5)
            Public CodiceStatoMembroAcquirente As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaAcquirente As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public NumeroFattura As CampoTipoX = New CampoTipoX(15)
            Public DataFattura As CampoTipoData = New CampoTipoData()
            Public CodiceServizio As CampoTipo9 = New CampoTipo9(6)
            Public ModalitaErogazione As CampoTipoX = New CampoTipoX(1)
            Public ModalitaIncasso As CampoTipoX = New CampoTipoX(1)
            Public CodicePaesePagamento As CampoTipoX = New CampoTipoX(2)

            Public Function GetOutput() As String
                Dim out As String = String.Empty
                out &= CodiceSezioneDoganaleRegistrazioneElencoDaRettificare.ValoreFormattato
                out &= AnnoRegistrazioneElencoDaRettificare.ValoreFormattato
                out &= ProtocolloElencoDaRettificare.ValoreFormattato
                out &= ProgressivoSezione3DaRettificare.ValoreFormattato
                out &= CodiceStatoMembroAcquirente.ValoreFormattato
                out &= CodiceIvaAcquirente.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= NumeroFattura.ValoreFormattato
                out &= DataFattura.ValoreFormattato
                out &= CodiceServizio.ValoreFormattato
                out &= ModalitaErogazione.ValoreFormattato
                out &= ModalitaIncasso.ValoreFormattato
                out &= CodicePaesePagamento.ValoreFormattato
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 5 layout of 29 characters: destination state and VAT code, the operation type
        ''' digit, then the new destination pair, which is blank unless the type is 3.
        ''' </summary>
        Private Class RecordSezione5Vendite
            Public CodiceStatoMembroDestinatarioMerce As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaDestinatarioMerce As CampoTipoX = New CampoTipoX(12)
            Public TipoOperazione As CampoTipoX = New CampoTipoX(1)
            Public CodiceStatoMembroNuovoDestinatarioMerce As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaNuovoDestinatarioMerce As CampoTipoX = New CampoTipoX(12)

            Public Function GetOutput() As String
                Dim out As String = String.Empty
                out &= CodiceStatoMembroDestinatarioMerce.ValoreFormattato
                out &= CodiceIvaDestinatarioMerce.ValoreFormattato
                out &= TipoOperazione.ValoreFormattato
                out &= CodiceStatoMembroNuovoDestinatarioMerce.ValoreFormattato
                out &= CodiceIvaNuovoDestinatarioMerce.ValoreFormattato
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 1 purchase layout: 49 characters with the currency amount after the euro amount,
        ''' plus 42 monthly characters, for 91 in all.
        ''' </summary>
        Private Class RecordSezione1Acquisti
            Public CodiceStatoMembroFornitore As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaFornitore As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public AmmontareOperazioniInValuta As CampoTipo9 = New CampoTipo9(13)
            Public CodiceNaturaTransazioneA As CampoTipoX = New CampoTipoX(1)
            Public CodiceNomenclaturaCombinataMerce As CampoTipo9 = New CampoTipo9(8)
            Public MassaNettaKg As CampoTipo9 = New CampoTipo9(10)
            Public QuantitaUMSupplementare As CampoTipo9 = New CampoTipo9(10)
            Public ValoreStatisticoEuro As CampoTipo9 = New CampoTipo9(13)
            Public CodiceCondizioniConsegna As CampoTipoX = New CampoTipoX(1)
            Public CodiceModoTrasporto As CampoTipo9 = New CampoTipo9(1)
            Public CodicePaeseProvenienza As CampoTipoX = New CampoTipoX(2)
            Public CodicePaeseOrigineMerce As CampoTipoX = New CampoTipoX(2)
            Public CodiceProvinciaDestinazioneMerce As CampoTipoX = New CampoTipoX(2)
            Public CodiceNaturaTransazioneB As CampoTipoX = New CampoTipoX(1)

            Public Function GetOutput(dichiarazioneMensile As Boolean) As String
                Dim out As String = String.Empty
                out &= CodiceStatoMembroFornitore.ValoreFormattato
                out &= CodiceIvaFornitore.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= AmmontareOperazioniInValuta.ValoreFormattato
                out &= CodiceNaturaTransazioneA.ValoreFormattato
                out &= CodiceNomenclaturaCombinataMerce.ValoreFormattato
                If dichiarazioneMensile Then
                    out &= MassaNettaKg.ValoreFormattato
                    out &= QuantitaUMSupplementare.ValoreFormattato
                    out &= ValoreStatisticoEuro.ValoreFormattato
                    out &= CodiceCondizioniConsegna.ValoreFormattato
                    out &= CodiceModoTrasporto.ValoreFormattato
                    out &= CodicePaeseProvenienza.ValoreFormattato
                    out &= CodicePaeseOrigineMerce.ValoreFormattato
                    out &= CodiceProvinciaDestinazioneMerce.ValoreFormattato
                    out &= CodiceNaturaTransazioneB.ValoreFormattato
                End If
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 2 purchase layout: like the sales correction but with a 13-character currency
        ''' amount after the euro amount, 55 characters in all, or 68 on monthly declarations. The
        ''' single sign character covers both amounts.
        ''' </summary>
        Private Class RecordSezione2Acquisti
            Public MeseRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public TrimestreRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(1)
            Public AnnoRiepilogoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public CodiceStatoMembroFornitore As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaFornitore As CampoTipoX = New CampoTipoX(12)
            Public SegnoVariazioni As CampoTipoX = New CampoTipoX(1)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public AmmontareOperazioniInValuta As CampoTipo9 = New CampoTipo9(13)
            Public CodiceNaturaTransazioneA As CampoTipoX = New CampoTipoX(1)
            Public CodiceNomenclaturaCombinataMerce As CampoTipo9 = New CampoTipo9(8)
            Public ValoreStatisticoEuro As CampoTipo9 = New CampoTipo9(13)

            Public Function GetOutput(dichiarazioneMensile As Boolean) As String
                Dim out As String = String.Empty
                out &= MeseRiepilogoDaRettificare.ValoreFormattato
                out &= TrimestreRiepilogoDaRettificare.ValoreFormattato
                out &= AnnoRiepilogoDaRettificare.ValoreFormattato
                out &= CodiceStatoMembroFornitore.ValoreFormattato
                out &= CodiceIvaFornitore.ValoreFormattato
                out &= SegnoVariazioni.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= AmmontareOperazioniInValuta.ValoreFormattato
                out &= CodiceNaturaTransazioneA.ValoreFormattato
                out &= CodiceNomenclaturaCombinataMerce.ValoreFormattato
                If dichiarazioneMensile Then
                    out &= ValoreStatisticoEuro.ValoreFormattato
                End If
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 3 purchase layout: 71 characters, with the currency amount after the euro amount
        ''' and otherwise the same order as section 3 sales.
        ''' </summary>
        Private Class RecordSezione3Acquisti
            Public CodiceStatoMembroFornitore As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaFornitore As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public AmmontareOperazioniInValuta As CampoTipo9 = New CampoTipo9(13)
            Public NumeroFattura As CampoTipoX = New CampoTipoX(15)
            Public DataFattura As CampoTipoData = New CampoTipoData()
            Public CodiceServizio As CampoTipo9 = New CampoTipo9(6)
            Public ModalitaErogazione As CampoTipoX = New CampoTipoX(1)
            Public ModalitaIncasso As CampoTipoX = New CampoTipoX(1)
            Public CodicePaesePagamento As CampoTipoX = New CampoTipoX(2)

            Public Function GetOutput() As String
                Dim out As String = String.Empty
                out &= CodiceStatoMembroFornitore.ValoreFormattato
                out &= CodiceIvaFornitore.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= AmmontareOperazioniInValuta.ValoreFormattato
                out &= NumeroFattura.ValoreFormattato
                out &= DataFattura.ValoreFormattato
                out &= CodiceServizio.ValoreFormattato
                out &= ModalitaErogazione.ValoreFormattato
                out &= ModalitaIncasso.ValoreFormattato
                out &= CodicePaesePagamento.ValoreFormattato
                Return out
            End Function
        End Class

        ''' <summary>
        ''' Section 4 purchase layout: the 19-character identification of the corrected list
        ''' followed by the section 3 purchase layout, 90 characters in all.
        ''' </summary>
        Private Class RecordSezione4Acquisti
            Public CodiceSezioneDoganaleRegistrazioneElencoDaRettificare As CampoTipo9 = New CampoTipo9(6)
            Public AnnoRegistrazioneElencoDaRettificare As CampoTipo9 = New CampoTipo9(2)
            Public ProtocolloElencoDaRettificare As CampoTipo9 = New CampoTipo9(6)
            Public ProgressivoSezione3DaRettificare As CampoTipo9 = New CampoTipo9(5)
            Public CodiceStatoMembroFornitore As CampoTipoX = New CampoTipoX(2)
            Public CodiceIvaFornitore As CampoTipoX = New CampoTipoX(12)
            Public AmmontareOperazioniEuro As CampoTipo9 = New CampoTipo9(13)
            Public AmmontareOperazioniInValuta As CampoTipo9 = New CampoTipo9(13)
            Public NumeroFattura As CampoTipoX = New CampoTipoX(15)
            Public DataFattura As CampoTipoData = New CampoTipoData()
            Public CodiceServizio As CampoTipo9 = New CampoTipo9(6)
            Public ModalitaErogazione As CampoTipoX = New CampoTipoX(1)
            Public ModalitaIncasso As CampoTipoX = New CampoTipoX(1)
            Public CodicePaesePagamento As CampoTipoX = New CampoTipoX(2)

            Public Function GetOutput() As String
                Dim out As String = String.Empty
                out &= CodiceSezioneDoganaleRegistrazioneElencoDaRettificare.ValoreFormattato
                out &= AnnoRegistrazioneElencoDaRettificare.ValoreFormattato
                out &= ProtocolloElencoDaRettificare.ValoreFormattato
                out &= ProgressivoSezione3DaRettificare.ValoreFormattato
                out &= CodiceStatoMembroFornitore.ValoreFormattato
                out &= CodiceIvaFornitore.ValoreFormattato
                out &= AmmontareOperazioniEuro.ValoreFormattato
                out &= AmmontareOperazioniInValuta.ValoreFormattato
                out &= NumeroFattura.ValoreFormattato
                out &= DataFattura.ValoreFormattato
                out &= CodiceServizio.ValoreFormattato
                out &= ModalitaErogazione.ValoreFormattato
                out &= ModalitaIncasso.ValoreFormattato
                out &= CodicePaesePagamento.ValoreFormattato
                Return out
            End Function
        End Class

#End Region
    End Class
End Namespace
