' Stores the application's parameters as one row per key in the user table @BRABENEX_RINGPARAMS
' through SAPbobsCOM DI API recordsets, and maps them to and from a nested BO.Parametri object.
' CaricaParametri reads every row and uses the row's Code to fill one property from the matching
' typed value column: string, integer, decimal or date. Booleans and enums are stored as
' one-letter strings. Salva opens a company transaction and first logs differences for a few
' settings by reloading the stored values. It then writes each parameter through a typed helper
' that formats the value and hands it to SalvaParametro, which inserts or updates the row by Code.
' Any failure rolls back the transaction and is rethrown as an ApplicationException that wraps the
' original error.
Imports SAPbobsCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.DAL.Extensions

''' <summary>
''' Holds only shared methods and no state of its own. Each call takes its recordsets from the
''' shared DataContextBase.Company connection.
''' </summary>
Public Class ParametriDM
    ''' <summary>
    ''' Carica i parametri dalla tabella
    ''' </summary>
    Public Shared Function CaricaParametri() As BO.Parametri
        ' Starts from a newly constructed object. A property keeps whatever default BO.Parametri
        ' gives it if its code has no row in the table, or if its enum row holds a letter that is
        ' not recognised.
        Dim o As New BO.Parametri

        ' These are declared outside the loop. Only stringaValue and oData are reset on every
        ' row, so only the string column is read as empty and the date as Nothing when null.
        Dim stringaValue As String
        Dim interoValue As Integer
        Dim decimale As Decimal
        Dim oData As Date?              'Oggetto data

        Dim oRs As SAPbobsCOM.Recordset
        ' Each DI API recordset is a COM object, so it is released explicitly in the Finally block
        ' whether the query succeeds or fails.
        oRs = DataContextBase.Company.GetBusinessObject(BoObjectTypes.BoRecordset)

        Dim strSql As String
        ' Reads all rows and all columns. Each row is one parameter identified by Code, and its
        ' value lives in one of four typed columns.
        strSql = "SELECT * FROM ""@BRABENEX_RINGPARAMS"""

        Try

            Call oRs.DoQuery(strSql)

            With oRs.Fields
                ' For every row, the four value variables are prepared first and the Code then
                ' picks which one to apply. MoveNext at the end of the body is the only thing that
                ' moves the recordset toward EoF.
                Do Until oRs.EoF

                    'stringa
                    If Not IsDBNull(.Item("U_ValoreStringa").Value) Then
                        stringaValue = .Item("U_ValoreStringa").Value.ToString
                    Else
                        ' A null string column becomes "". ValoreStringaToBoolean maps that to
                        ' False, and the LIMODALI case below maps it to Nessuna.
                        stringaValue = ""
                    End If

                    'Intero
                    If Not IsDBNull(.Item("U_ValoreIntero").Value) Then
                        ' Value is an Object, and this assignment relies on implicit conversion to
                        ' Integer. The decimal read below works the same way.
                        interoValue = .Item("U_ValoreIntero").Value
                    End If

                    'Decimale
                    If Not IsDBNull(.Item("U_ValoreDecimale").Value) Then
                        decimale = .Item("U_ValoreDecimale").Value
                    End If

                    'Data
                    If Not IsDBNull(.Item("U_ValoreData").Value) Then
                        ' The column value is turned into text and then implicitly converted back
                        ' to Date?, so the text must parse as a date under the current culture. A
                        ' parse failure is caught below and rethrown as a LastSqlException.
                        oData = .Item("U_ValoreData").Value.ToString
                        'Qui devo controllare se la data è vuota (databasebold)
                        If AddOn.DateIsNull(oData.Value) Then
                            oData = Nothing
                        End If
                    Else
                        oData = Nothing
                    End If

                    ' Matches on the upper-cased Code, so codes stored in any letter case still
                    ' match. Rows with codes not listed here are read and ignored, and if two rows
                    ' carry the same code the later row wins.
                    Select Case .Item("Code").Value.ToString.ToUpper
                        ' Each Case copies one of the prepared values into one property. The value
                        ' read here must come from the same column that the Salva helper writes
                        ' for this code (stringa, intero, decimale or data); otherwise the
                        ' property does not receive the stored value.
                        Case "DOARPATH" : o.Archiviazione.CartellaArchiviazioneDocumenti = stringaValue
                        Case "DODFLATT" : o.Archiviazione.CodiceAttributoDefault = stringaValue
                        ' Flags are stored as "S" or "N" text in the string column and decoded by
                        ' ValoreStringaToBoolean.
                        Case "DOABRIAR" : o.Archiviazione.AbilitaRichiestaArchiviazioneDopoAggiunta = ValoreStringaToBoolean(stringaValue)

                        Case "IVFOGGMA" : o.InvioRiepilogoFatturato.OggettoMail = stringaValue
                        Case "IVFCORMA" : o.InvioRiepilogoFatturato.CorpoMail = stringaValue
                        Case "IVFCOPCO" : o.InvioRiepilogoFatturato.Ccn = stringaValue
                        Case "IVFTIPAT" : o.InvioRiepilogoFatturato.TipoAttivita = interoValue
                        Case "IVFCOATT" : o.InvioRiepilogoFatturato.CodiceAttributo = stringaValue

                        Case "SMTPSERV" : o.ServerSmtp.Server = stringaValue
                        Case "SMTPUTEN" : o.ServerSmtp.Utente = stringaValue
                        Case "SMTPPASS" : o.ServerSmtp.Password = stringaValue
                        Case "SMTPPORT" : o.ServerSmtp.Porta = interoValue

                        Case "COPNSRGR" : o.Controlli.BloccaPrimaNotaPerGruppoSerie = ValoreStringaToBoolean(stringaValue)
                        Case "COPNGRUP" : o.Controlli.GruppoSeriePrimaNota = interoValue
                        Case "COFTACDT" : o.Controlli.BloccaFattAcqDataPrecedente = ValoreStringaToBoolean(stringaValue)
                        Case "COFTACRI" : o.Controlli.BloccaFattAcqNumAtCard = ValoreStringaToBoolean(stringaValue)
                        Case "COACQRNG" : o.Controlli.AbilitaRangeDateDocAcq = ValoreStringaToBoolean(stringaValue)
                        ' Date parameters are nullable, so an empty range bound stays Nothing in
                        ' the BO instead of becoming a default date.
                        Case "COACQDT1" : o.Controlli.DataAcqInizio = oData
                        Case "COACQDT2" : o.Controlli.DataAcqFine = oData
                        Case "COVENRNG" : o.Controlli.AbilitaRangeDateDocVen = ValoreStringaToBoolean(stringaValue)
                        Case "COVENDT1" : o.Controlli.DataVenInizio = oData
                        Case "COVENDT2" : o.Controlli.DataVenFine = oData
                        Case "COLIMIGG" : o.Controlli.LimiteFuturoGG = interoValue
                        Case "COBLFTDI" : o.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento = ValoreStringaToBoolean(stringaValue)

                        Case "ABABILIT" : o.AutorizzazioniBp.Abilitate = ValoreStringaToBoolean(stringaValue)

                        Case "OBABILPI" : o.OneriBancari.AbilitaPerPagamentiEntrata = ValoreStringaToBoolean(stringaValue)
                        Case "OBABILPU" : o.OneriBancari.AbilitaPerPagamentiUscita = ValoreStringaToBoolean(stringaValue)
                        Case "OBCAUSAL" : o.OneriBancari.CausalePrimaNota = stringaValue

                        Case "DBINTSEC" : o.ConnessioneDb.IntegratedSecurity = ValoreStringaToBoolean(stringaValue)
                        Case "DBUTENTE" : o.ConnessioneDb.Utente = stringaValue
                        Case "DBPASSWO" : o.ConnessioneDb.Password = stringaValue
                        Case "DBCONSTR" : o.ConnessioneDb.StringaConnessione = stringaValue

                        Case "SFPERINI" : o.StampeFiscali.PeriodoInizio = stringaValue
                        Case "SFANNINI" : o.StampeFiscali.AnnoInizio = interoValue
                        Case "SFANTPDF" : o.StampeFiscali.AnteprimaDiStampaInPDF = ValoreStringaToBoolean(stringaValue)

                        Case "RIREPORT" : o.RegistriIVA.Report = stringaValue

                        ' Enum parameters are stored as one-letter codes, and these letters must
                        ' match the ones Salva writes. A letter not listed leaves the property at
                        ' its default.
                        Case "LIMODALI"
                            Select Case stringaValue
                                ' An empty string maps to Nessuna, and a null column also arrives
                                ' here as "". Salva writes "" for Nessuna, so this value survives
                                ' a save and reload.
                                Case "" : o.LiquidazioneIVA.Modalita = BO.EnumModalitaIVA.Nessuna
                                Case "M" : o.LiquidazioneIVA.Modalita = BO.EnumModalitaIVA.Mensile
                                Case "T" : o.LiquidazioneIVA.Modalita = BO.EnumModalitaIVA.Trimestrale
                            End Select

                        Case "LIPERINT" : o.LiquidazioneIVA.PercentualeInteressiTrimestrale = decimale
                        Case "LICREPRE" : o.LiquidazioneIVA.CreditoAnnoPrecedente = decimale
                        Case "LIPAGPRE" : o.LiquidazioneIVA.UltimaPaginaPrecedente = interoValue
                        Case "LISIVAAT" : o.LiquidazioneIVA.StampaSoloCodiciIvaAttivi = ValoreStringaToBoolean(stringaValue)
                        Case "LISIVARE" : o.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni = ValoreStringaToBoolean(stringaValue)
                        Case "LISOSERE" : o.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva = ValoreStringaToBoolean(stringaValue)
                        Case "LISUDREG" : o.LiquidazioneIVA.SuddividiRiepilogoPerRegistro = ValoreStringaToBoolean(stringaValue)

                        ' Unlike LIMODALI, there is no case for "", so an empty or unknown value
                        ' leaves TipoData at its default.
                        Case "LITIPDAT"
                            Select Case stringaValue
                                Case "U" : o.LiquidazioneIVA.TipoData = BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataUltimaRegistrazione
                                Case "P" : o.LiquidazioneIVA.TipoData = BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataPrimaRegistrazione
                                Case "V" : o.LiquidazioneIVA.TipoData = BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataValuta
                            End Select

                        Case "LICSAPGI" : o.LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA = stringaValue
                        Case "LISCSPGI" : o.LiquidazioneIVA.SuddividiContoSaldoPrimaNotaGirocontoIVA = ValoreStringaToBoolean(stringaValue)

                        Case "PLPLAINI" : o.Plafond.PlafondIniziale = decimale
                        Case "PLALDTIN" : o.AlertPlafond.DataInizio = oData
                        Case "PLALDTFI" : o.AlertPlafond.DataFine = oData
                        Case "PLALPESO" : o.AlertPlafond.PercentualeSoglia = interoValue
                        Case "PLALIMOF" : o.AlertPlafond.ImportoOrdiniFornitoreAperti = decimale

                        Case "SEBLPGFA" : o.Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto = ValoreStringaToBoolean(stringaValue)
                        Case "SECPNCCA" : o.Servizi.CreaPrimaNotaCompensazioneContiAcquisti = ValoreStringaToBoolean(stringaValue)
                        Case "SECPNCPP" : o.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente = interoValue
                        Case "SECPNCPC" : o.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente = interoValue

                        Case "GBSTNUTR" : o.GiornaleBollato.StampaNumeroTransazione = ValoreStringaToBoolean(stringaValue)
                        Case "GBREPORT" : o.GiornaleBollato.PercorsoCompletoFileReport = stringaValue

                        Case "RRATTPAS" : o.RateiRisconti.CreaRegistrazioniDistinteAttiviPassivi = ValoreStringaToBoolean(stringaValue)
                        Case "RRMAXLIN" : o.RateiRisconti.NumeroMassimoLineePrimaNota = interoValue
                        Case "RRPATOSS" : o.RateiRisconti.PatternDicituraOsservazioni = stringaValue
                        Case "RRCOPCNR" : o.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo = ValoreStringaToBoolean(stringaValue)
                        Case "RRBLCRSI" : o.RateiRisconti.BloccaCreazioneDocSenzaInfo = ValoreStringaToBoolean(stringaValue)
                        Case "RRVRDDRR" : o.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto = ValoreStringaToBoolean(stringaValue)

                        Case "PMUCRPRA" : o.PagamentiMassiviUscita.CreaUnPagamentoPerOgniRata = ValoreStringaToBoolean(stringaValue)

                        ' The letters N, D and F select the three SEPA grouping options. Any other
                        ' value, including "", leaves the default in place.
                        Case "PMURGFSE"
                            Select Case stringaValue
                                Case "N" : o.PagamentiMassiviUscita.RaggruppamentoFileSEPA = BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.NoRaggruppamento
                                Case "D" : o.PagamentiMassiviUscita.RaggruppamentoFileSEPA = BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.RaggruppamentoSoloPerData
                                Case "F" : o.PagamentiMassiviUscita.RaggruppamentoFileSEPA = BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.RaggruppamentoFullDD
                            End Select

                        Case "PMECRPRA" : o.PagamentiMassiviEntrata.CreaUnPagamentoPerOgniRata = ValoreStringaToBoolean(stringaValue)

                        Case "MCREPORT" : o.MastriniContabili.PercorsoCompletoFileReport = stringaValue

                        Case "SLBASURL" : o.ServiceLayer.BaseUrl = stringaValue
                        Case "SLIGNSSL" : o.ServiceLayer.IgnoraValidazioneCertificatoSSL = ValoreStringaToBoolean(stringaValue)

                    End Select

                    ' This must stay the last statement of the loop body, because without it EoF
                    ' never turns true.
                    Call oRs.MoveNext()
                Loop
            End With

            ' Returning from inside Try still runs Finally, so the recordset is released before
            ' the caller receives the object.
            Return o

        Catch ex As Exception
            ' Any failure in the read, including a date conversion error, is rethrown together
            ' with the query text.
            Throw New LastSqlException("Errore in caricamento parametri.", ex, strSql)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oRs)
        End Try
    End Function

    ''' <summary>
    ''' Decodes the stored "S"/"N" format. The text is trimmed and upper-cased first, so " s " gives
    ''' True, while "N", "" or any other text gives False.
    ''' </summary>
    Private Shared Function ValoreStringaToBoolean(ByVal valore As String) As Boolean
        Return IIf(valore.Trim.ToUpper = "S", True, False)
    End Function

    ''' <summary>
    ''' The inverse of ValoreStringaToBoolean: True becomes "S" and False becomes "N", so a saved
    ''' flag reloads to the same value. IIf returns an Object, hence the ToString.
    ''' </summary>
    Private Shared Function ValoreBooleanToString(ByVal valore As Boolean) As String
        Return IIf(valore, "S", "N").ToString
    End Function

    ''' <summary>
    ''' Salva nella tabella parametri
    ''' </summary>
    Public Shared Sub Salva(ByVal o As BO.Parametri)
        ' Everything from the change log to the last parameter runs inside one DI API transaction.
        ' The change log is built first because it reloads the stored values with CaricaParametri
        ' for comparison; if it ran after the writes, it would compare the new values with
        ' themselves and log nothing.
        Try
            '****************************************************
            Call DataContextBase.Company.StartTransaction()
            '****************************************************

            '************************************************
            'Registro le modifiche effettuate
            Call SalvaRegistroModifiche(o)
            '************************************************

            '************************************************
            'Archiviazione
            Call SalvaParametroStringa("DOARPATH", o.Archiviazione.CartellaArchiviazioneDocumenti)
            Call SalvaParametroStringa("DODFLATT", o.Archiviazione.CodiceAttributoDefault)
            ' Booleans are written to the string column as "S"/"N", which is the form
            ' CaricaParametri decodes.
            Call SalvaParametroStringa("DOABRIAR", ValoreBooleanToString(o.Archiviazione.AbilitaRichiestaArchiviazioneDopoAggiunta))

            'Invio riepilogo Fatturato
            Call SalvaParametroStringa("IVFOGGMA", o.InvioRiepilogoFatturato.OggettoMail)
            Call SalvaParametroStringa("IVFCORMA", o.InvioRiepilogoFatturato.CorpoMail)
            Call SalvaParametroStringa("IVFCOPCO", o.InvioRiepilogoFatturato.Ccn)
            ' Integer settings go to U_ValoreIntero, which is the same column the load side reads
            ' for this code.
            Call SalvaParametroIntero("IVFTIPAT", o.InvioRiepilogoFatturato.TipoAttivita)
            Call SalvaParametroStringa("IVFCOATT", o.InvioRiepilogoFatturato.CodiceAttributo)

            'Server SMTP
            Call SalvaParametroStringa("SMTPSERV", o.ServerSmtp.Server)
            Call SalvaParametroStringa("SMTPUTEN", o.ServerSmtp.Utente)
            Call SalvaParametroStringa("SMTPPASS", o.ServerSmtp.Password)
            Call SalvaParametroIntero("SMTPPORT", o.ServerSmtp.Porta)

            'Controlli
            Call SalvaParametroStringa("COPNSRGR", ValoreBooleanToString(o.Controlli.BloccaPrimaNotaPerGruppoSerie))
            Call SalvaParametroIntero("COPNGRUP", o.Controlli.GruppoSeriePrimaNota)
            Call SalvaParametroStringa("COFTACDT", ValoreBooleanToString(o.Controlli.BloccaFattAcqDataPrecedente))
            Call SalvaParametroStringa("COFTACRI", ValoreBooleanToString(o.Controlli.BloccaFattAcqNumAtCard))
            Call SalvaParametroStringa("COACQRNG", ValoreBooleanToString(o.Controlli.AbilitaRangeDateDocAcq))
            ' A Nothing date, or a date that AddOn.DateIsNull flags, is stored as SQL NULL.
            Call SalvaParametroData("COACQDT1", o.Controlli.DataAcqInizio)
            Call SalvaParametroData("COACQDT2", o.Controlli.DataAcqFine)
            Call SalvaParametroStringa("COVENRNG", ValoreBooleanToString(o.Controlli.AbilitaRangeDateDocVen))
            Call SalvaParametroData("COVENDT1", o.Controlli.DataVenInizio)
            Call SalvaParametroData("COVENDT2", o.Controlli.DataVenFine)
            Call SalvaParametroIntero("COLIMIGG", o.Controlli.LimiteFuturoGG)
            Call SalvaParametroStringa("COBLFTDI", ValoreBooleanToString(o.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento))

            'Autorizzazioni BP
            Call SalvaParametroStringa("ABABILIT", ValoreBooleanToString(o.AutorizzazioniBp.Abilitate))

            'Oneri bancari
            Call SalvaParametroStringa("OBABILPI", ValoreBooleanToString(o.OneriBancari.AbilitaPerPagamentiEntrata))
            Call SalvaParametroStringa("OBABILPU", ValoreBooleanToString(o.OneriBancari.AbilitaPerPagamentiUscita))
            Call SalvaParametroStringa("OBCAUSAL", o.OneriBancari.CausalePrimaNota)

            'Connessione al database
            Call SalvaParametroStringa("DBINTSEC", ValoreBooleanToString(o.ConnessioneDb.IntegratedSecurity))
            Call SalvaParametroStringa("DBUTENTE", o.ConnessioneDb.Utente)
            Call SalvaParametroStringa("DBPASSWO", o.ConnessioneDb.Password)
            Call SalvaParametroStringa("DBCONSTR", o.ConnessioneDb.StringaConnessione)

            'Stampe fiscali
            Call SalvaParametroStringa("SFPERINI", o.StampeFiscali.PeriodoInizio)
            Call SalvaParametroIntero("SFANNINI", o.StampeFiscali.AnnoInizio)
            Call SalvaParametroStringa("SFANTPDF", ValoreBooleanToString(o.StampeFiscali.AnteprimaDiStampaInPDF))

            'Registri IVA
            Call SalvaParametroStringa("RIREPORT", o.RegistriIVA.Report)

            'Impostazioni liquidazione iva
            Dim valModalitaLiquidazione As String = ""
            ' Mensile and Trimestrale become "M" and "T". Nessuna and any other value fall through
            ' and store "", which reloads as Nessuna.
            Select Case o.LiquidazioneIVA.Modalita
                Case BO.EnumModalitaIVA.Mensile : valModalitaLiquidazione = "M"
                Case BO.EnumModalitaIVA.Trimestrale : valModalitaLiquidazione = "T"
            End Select
            Call SalvaParametroStringa("LIMODALI", valModalitaLiquidazione)

            ' Decimals go to U_ValoreDecimale with a dot as the decimal separator; see
            ' SalvaParametroDecimale.
            Call SalvaParametroDecimale("LIPERINT", o.LiquidazioneIVA.PercentualeInteressiTrimestrale)
            Call SalvaParametroDecimale("LICREPRE", o.LiquidazioneIVA.CreditoAnnoPrecedente)
            Call SalvaParametroIntero("LIPAGPRE", o.LiquidazioneIVA.UltimaPaginaPrecedente)
            Call SalvaParametroStringa("LISIVAAT", ValoreBooleanToString(o.LiquidazioneIVA.StampaSoloCodiciIvaAttivi))
            Call SalvaParametroStringa("LISIVARE", ValoreBooleanToString(o.LiquidazioneIVA.StampaSoloCodiciIvaConRegistrazioni))
            Call SalvaParametroStringa("LISOSERE", ValoreBooleanToString(o.LiquidazioneIVA.SoloSerieDefiniteNeiRegistriIva))
            Call SalvaParametroStringa("LISUDREG", ValoreBooleanToString(o.LiquidazioneIVA.SuddividiRiepilogoPerRegistro))
            ' TipoData follows the same pattern. An unmatched value stores "", which
            ' CaricaParametri does not map, so the BO default applies on the next load.
            Dim valTipoData As String = ""
            Select Case o.LiquidazioneIVA.TipoData
                Case BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataUltimaRegistrazione : valTipoData = "U"
                Case BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataPrimaRegistrazione : valTipoData = "P"
                Case BO.Parametri.ParametriLiquidazioneIVA.EnumTipoData.DataValuta : valTipoData = "V"
            End Select
            Call SalvaParametroStringa("LITIPDAT", valTipoData)
            Call SalvaParametroStringa("LICSAPGI", o.LiquidazioneIVA.CodiceContoSaldoPrimaNotaGirocontoIVA)
            Call SalvaParametroStringa("LISCSPGI", ValoreBooleanToString(o.LiquidazioneIVA.SuddividiContoSaldoPrimaNotaGirocontoIVA))

            'Plafond
            Call SalvaParametroDecimale("PLPLAINI", o.Plafond.PlafondIniziale)
            Call SalvaParametroData("PLALDTIN", o.AlertPlafond.DataInizio)
            Call SalvaParametroData("PLALDTFI", o.AlertPlafond.DataFine)
            Call SalvaParametroIntero("PLALPESO", o.AlertPlafond.PercentualeSoglia)
            Call SalvaParametroDecimale("PLALIMOF", o.AlertPlafond.ImportoOrdiniFornitoreAperti)

            'Servizi
            Call SalvaParametroStringa("SEBLPGFA", ValoreBooleanToString(o.Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto))
            Call SalvaParametroStringa("SECPNCCA", ValoreBooleanToString(o.Servizi.CreaPrimaNotaCompensazioneContiAcquisti))
            Call SalvaParametroIntero("SECPNCPP", o.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente)
            Call SalvaParametroIntero("SECPNCPC", o.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente)

            'Giornale bollato
            Call SalvaParametroStringa("GBSTNUTR", ValoreBooleanToString(o.GiornaleBollato.StampaNumeroTransazione))
            Call SalvaParametroStringa("GBREPORT", o.GiornaleBollato.PercorsoCompletoFileReport)

            'Rateo risconti
            Call SalvaParametroStringa("RRATTPAS", ValoreBooleanToString(o.RateiRisconti.CreaRegistrazioniDistinteAttiviPassivi))
            Call SalvaParametroIntero("RRMAXLIN", o.RateiRisconti.NumeroMassimoLineePrimaNota)
            Call SalvaParametroStringa("RRPATOSS", o.RateiRisconti.PatternDicituraOsservazioni)
            Call SalvaParametroStringa("RRCOPCNR", ValoreBooleanToString(o.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo))
            Call SalvaParametroStringa("RRBLCRSI", ValoreBooleanToString(o.RateiRisconti.BloccaCreazioneDocSenzaInfo))
            Call SalvaParametroStringa("RRVRDDRR", ValoreBooleanToString(o.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto))

            'Pagamenti massivi uscita
            Call SalvaParametroStringa("PMUCRPRA", ValoreBooleanToString(o.PagamentiMassiviUscita.CreaUnPagamentoPerOgniRata))

            ' N, D and F are the only letters CaricaParametri recognises for PMURGFSE. An enum
            ' value that matches none of them stores "".
            Dim strRaggruppamento As String = ""
            Select Case o.PagamentiMassiviUscita.RaggruppamentoFileSEPA
                Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.NoRaggruppamento : strRaggruppamento = "N"
                Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.RaggruppamentoSoloPerData : strRaggruppamento = "D"
                Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.RaggruppamentoFullDD : strRaggruppamento = "F"
            End Select
            Call SalvaParametroStringa("PMURGFSE", strRaggruppamento)

            'Pagamenti massivi entrata
            Call SalvaParametroStringa("PMECRPRA", ValoreBooleanToString(o.PagamentiMassiviEntrata.CreaUnPagamentoPerOgniRata))

            'Mastrini contabili
            Call SalvaParametroStringa("MCREPORT", o.MastriniContabili.PercorsoCompletoFileReport)

            'Service Layer
            Call SalvaParametroStringa("SLBASURL", o.ServiceLayer.BaseUrl)
            Call SalvaParametroStringa("SLIGNSSL", ValoreBooleanToString(o.ServiceLayer.IgnoraValidazioneCertificatoSSL))

            ' The commit is reached only if every write above returned without throwing.
            Call DataContextBase.Company.EndTransaction(BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            ' A rollback is attempted only while a transaction is open, so it is skipped when, for
            ' example, StartTransaction itself failed.
            If DataContextBase.Company.InTransaction Then
                Call DataContextBase.Company.EndTransaction(BoWfTransOpt.wf_RollBack)
            End If
            ' Callers receive an ApplicationException whose InnerException is the original error,
            ' often a LastSqlException that carries the failing SQL.
            Throw New ApplicationException("Errore in salvataggio parametri.", ex)
        End Try
    End Sub

    Private Shared Sub SalvaParametroStringa(ByVal parName As String, ByVal parValue As String)
        ' Builds a quoted SQL literal and doubles each single quote inside it, so l'anno becomes
        ' 'l''anno'.
        Dim sqlValue As String = "'" & parValue.ToString.Replace("'", "''") & "'"
        Dim dbField As String = "U_ValoreStringa"
        Call SalvaParametro(parName, sqlValue, dbField)
    End Sub

    Private Shared Sub SalvaParametroIntero(ByVal parName As String, ByVal parValue As Integer)
        ' The integer is inserted into the statement unquoted, so 25 is written as 25 and -3 as
        ' -3.
        Dim sqlValue As String = parValue.ToString
        Dim dbField As String = "U_ValoreIntero"
        Call SalvaParametro(parName, sqlValue, dbField)
    End Sub

    Private Shared Sub SalvaParametroDecimale(ByVal parName As String, ByVal parValue As Decimal)
        ' Decimal.ToString follows the current culture, so a comma-decimal culture would produce
        ' 12,5 and break the SQL; replacing the comma gives 12.5. Without a format string,
        ' ToString adds no thousands separators, so the only comma is the decimal one.
        Dim sqlValue As String = parValue.ToString.Replace(",", ".")
        Dim dbField As String = "U_ValoreDecimale"
        Call SalvaParametro(parName, sqlValue, dbField)
    End Sub

    ''' <summary>
    ''' Produces either the unquoted keyword NULL or a quoted date literal built by the ToSql
    ''' extension.
    ''' </summary>
    Private Shared Sub SalvaParametroData(ByVal parName As String, ByVal parValue As Date?)
        Dim sqlValue As String
        If parValue.HasValue Then
            ' A date value that AddOn.DateIsNull flags is also written as NULL, matching the check
            ' in CaricaParametri.
            If AddOn.DateIsNull(parValue.Value) Then
                sqlValue = "NULL"
            Else
                sqlValue = "'" & parValue.Value.ToSql & "'"
            End If
        Else
            sqlValue = "NULL"
        End If
        Dim dbField As String = "U_ValoreData"
        Call SalvaParametro(parName, sqlValue, dbField)
    End Sub

    ''' <summary>
    ''' Inserts or updates one row by Code. It receives an already-formatted SQL value (a quoted
    ''' literal, a number or NULL) plus the target column, so each call touches one value column of
    ''' one row.
    ''' </summary>
    Private Shared Sub SalvaParametro(ByVal parName As String, ByVal sqlValue As String, ByVal dbField As String)
        Dim strSql As String = ""
        Dim oRs As SAPbobsCOM.Recordset
        oRs = DataContextBase.Company.GetBusinessObject(BoObjectTypes.BoRecordset)

        Try
            ' The existence check runs its own query first, so each parameter costs two
            ' round-trips. If that check throws, strSql is still empty when the error is wrapped
            ' below.
            If Not EsisteParametro(parName) Then
                ' A new row gets both Code and Name set to the parameter key, and only the one
                ' value column is filled.
                strSql = "INSERT INTO ""@BRABENEX_RINGPARAMS"" (""Code"", ""Name"", """ & dbField & """) VALUES ('" & parName & "', '" & parName & "', " & sqlValue & ")"
            Else
                ' For an existing row, only the target column is replaced; the other typed columns
                ' keep their current contents.
                strSql = "UPDATE ""@BRABENEX_RINGPARAMS"" SET """ & dbField & """ = " & sqlValue & " WHERE ""Code"" = '" & parName & "'"
            End If

            Call oRs.DoQuery(strSql)

        Catch ex As Exception
            Throw New LastSqlException("Errore in salvataggio parametro.", ex, strSql)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oRs)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one row has this Code. A query error is not caught here and
    ''' reaches the handler in SalvaParametro.
    ''' </summary>
    Private Shared Function EsisteParametro(ByVal parName As String) As Boolean
        Dim oRs As SAPbobsCOM.Recordset
        oRs = DataContextBase.Company.GetBusinessObject(BoObjectTypes.BoRecordset)

        Dim strSql As String
        strSql = "SELECT 1 FROM ""@BRABENEX_RINGPARAMS"" WHERE ""Code"" = '" & parName & "'"

        Try
            Call oRs.DoQuery(strSql)
            ' EoF immediately after the query means no row matched.
            Return Not oRs.EoF
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oRs)
        End Try
    End Function

#Region "Registro modifiche"

    ''' <summary>
    ''' Creates audit entries for eleven settings only, comparing the incoming object with a fresh
    ''' load from the table. Every entry shares one timestamp and the company's current user name.
    ''' </summary>
    Private Shared Sub SalvaRegistroModifiche(ByVal newVal As BO.Parametri)
        Dim registroModifiche As New List(Of BO.RegistroModifica)

        ' The time is captured once, so every entry from one save carries the same timestamp.
        Dim data As Date = Date.Now
        Dim oldVal As BO.Parametri
        Dim oRM As BO.RegistroModifica

        Dim oggetto As String = "@BRABENEX_RINGPARAMS"
        ' This load must happen before Salva writes any parameter; Salva calls this method first
        ' for that reason.
        oldVal = CaricaParametri()

        ' Each check adds one entry naming the code and showing the old and new values through
        ' ToString, so a Boolean appears as True/False rather than the stored S/N.
        If newVal.Controlli.AbilitaRangeDateDocAcq <> oldVal.Controlli.AbilitaRangeDateDocAcq Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro {0} da {1} a {2}.", "COACQRNG", oldVal.Controlli.AbilitaRangeDateDocAcq.ToString, newVal.Controlli.AbilitaRangeDateDocAcq.ToString)
            registroModifiche.Add(oRM)
        End If

        ' Dates are compared through DateDiverse, so a change between Nothing and a real date
        ' counts as a change.
        If DateDiverse(newVal.Controlli.DataAcqInizio, oldVal.Controlli.DataAcqInizio) Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COACQDT1", oldVal.Controlli.DataAcqInizio.ToString, newVal.Controlli.DataAcqInizio.ToString)
            registroModifiche.Add(oRM)
        End If
        If DateDiverse(newVal.Controlli.DataAcqFine, oldVal.Controlli.DataAcqFine) Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COACQDT2", oldVal.Controlli.DataAcqFine.ToString, newVal.Controlli.DataAcqFine.ToString)
            registroModifiche.Add(oRM)
        End If
        If newVal.Controlli.AbilitaRangeDateDocVen <> oldVal.Controlli.AbilitaRangeDateDocVen Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COVENRNG", oldVal.Controlli.AbilitaRangeDateDocVen.ToString, newVal.Controlli.AbilitaRangeDateDocVen.ToString)
            registroModifiche.Add(oRM)
        End If
        If DateDiverse(newVal.Controlli.DataVenInizio, oldVal.Controlli.DataVenInizio) Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COVENDT1", oldVal.Controlli.DataVenInizio.ToString, newVal.Controlli.DataVenInizio.ToString)
            registroModifiche.Add(oRM)
        End If
        If DateDiverse(newVal.Controlli.DataVenFine, oldVal.Controlli.DataVenFine) Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COVENDT2", oldVal.Controlli.DataVenFine.ToString, newVal.Controlli.DataVenFine.ToString)
            registroModifiche.Add(oRM)
        End If
        If newVal.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento <> oldVal.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "COBLFTDI", oldVal.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento.ToString, newVal.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento.ToString)
            registroModifiche.Add(oRM)
        End If
        ' Enums are compared and shown by member name, for example DataValuta, not by the stored
        ' letter.
        If newVal.LiquidazioneIVA.TipoData <> oldVal.LiquidazioneIVA.TipoData Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "LITIPDAT", oldVal.LiquidazioneIVA.TipoData.ToString, newVal.LiquidazioneIVA.TipoData.ToString)
            registroModifiche.Add(oRM)
        End If
        If newVal.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo <> oldVal.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "RRCOPCNR", oldVal.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo.ToString, newVal.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo.ToString)
            registroModifiche.Add(oRM)
        End If
        If newVal.RateiRisconti.BloccaCreazioneDocSenzaInfo <> oldVal.RateiRisconti.BloccaCreazioneDocSenzaInfo Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "RRBLCRSI", oldVal.RateiRisconti.BloccaCreazioneDocSenzaInfo.ToString, newVal.RateiRisconti.BloccaCreazioneDocSenzaInfo.ToString)
            registroModifiche.Add(oRM)
        End If
        If newVal.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto <> oldVal.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto Then
            oRM = New BO.RegistroModifica(data, DataContextBase.Company.UserName, oggetto)
            oRM.DescrizioneModifica = String.Format("Modifica al parametro '{0}' da '{1}' a '{2}'.", "RRVRDDRR", oldVal.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto.ToString, newVal.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto.ToString)
            registroModifiche.Add(oRM)
        End If

        'Salvataggio effettivo se ci sono modifiche
        If registroModifiche.Count > 0 Then
            ' The entries are sent in a single call, and only when at least one difference was
            ' found.
            Call RegistroModificaDM.Crea(registroModifiche)
        End If
    End Sub

    ''' <summary>
    ''' Confronta due date, se sono differenti ritorno true
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function DateDiverse(data1 As Date?, data2 As Date?) As Boolean
        ' When both dates are present they are compared exactly, including time of day, so 1 Jan
        ' 00:00 and 1 Jan 12:00 count as different.
        If data1.HasValue AndAlso data2.HasValue Then
            If Date.Compare(data1.Value, data2.Value) = 0 Then
                Return False
            Else
                Return True
            End If
        ElseIf data1.HasValue And data2.HasValue = False Then
            Return True
        ElseIf data1.HasValue = False And data2.HasValue Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
