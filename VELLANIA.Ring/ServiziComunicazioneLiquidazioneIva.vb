' Builds and exports periodic VAT settlement communications. Elabora turns a chosen year and
' quarter into one form per settled period. FillModulo copies and derives the form amounts from a
' stored settlement, and CalcolaImponibili adds the taxable totals from the VAT summary for that
' period's date range. CreaFileXml then passes those forms, with header data, to the communication
' builder and writes the XML file. BuildFileName gives the matching file name.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.Servizi
Imports PRINOFEN.Common.Servizi.ComunicazioniElettroniche

Public Class ServiziComunicazioneLiquidazioneIva

    Public Shared Function Elabora(anno As Integer, trimestre As String) As IList(Of ComunicazioneLiquidazioneIvaModulo)
        Dim periodoTrimestrale = ServiziStampeFiscali.GetPeriodo(trimestre)
        Dim periodoLiquidazioneIva As PeriodoIva

        ' The settlement looked up here is the quarter's own period, or its last month when
        ' settlements are monthly, so the check below requires the whole quarter to be settled.
        Select Case RingParams.LiquidazioneIVA.Modalita
            Case EnumModalitaIVA.Mensile
                periodoLiquidazioneIva = ServiziStampeFiscali.GetPeriodoByMese(periodoTrimestrale.MeseFine)
            Case Else
                periodoLiquidazioneIva = periodoTrimestrale
        End Select

        Dim liqIva = ServiziLiquidazioneIva.GetByKey(anno, periodoLiquidazioneIva.CodPeriodo)
        If TypeOf (liqIva) Is LiquidazioneIvaSconosciuta Then
            ' Any mode other than Mensile or Trimestrale passes this check but produces an empty
            ' list.
            Throw New ValidationException("La liquidazione IVA del trimestre selezionato non è ancora stata elaborata.")
        End If

        Dim result = New List(Of ComunicazioneLiquidazioneIvaModulo)
        Select Case RingParams.LiquidazioneIVA.Modalita
            Case EnumModalitaIVA.Mensile
                ' Each month is looked up separately, and months with no settlement are skipped,
                ' so the list can hold fewer than three forms.
                For mese = periodoTrimestrale.MeseInizio To periodoTrimestrale.MeseFine
                    Dim periodo = ServiziStampeFiscali.GetPeriodoByMese(mese).CodPeriodo
                    liqIva = ServiziLiquidazioneIva.GetByKey(anno, periodo)
                    If Not TypeOf (liqIva) Is LiquidazioneIvaSconosciuta Then
                        Dim modulo = New ComunicazioneLiquidazioneIvaModulo With {
                            .CodicePeriodo = periodo
                        }
                        FillModulo(liqIva, anno, modulo)
                        result.Add(modulo)
                    End If
                Next

            Case EnumModalitaIVA.Trimestrale
                Dim periodo = periodoTrimestrale.CodPeriodo
                Dim modulo = New ComunicazioneLiquidazioneIvaModulo With {
                        .CodicePeriodo = periodo
                    }
                ' Reuses the settlement already fetched and checked above for the quarter's code.
                FillModulo(liqIva, anno, modulo)
                result.Add(modulo)
        End Select

        Return result
    End Function

    Private Shared Sub FillModulo(liqIva As LiquidazioneIVA, anno As Integer, ByRef modulo As ComunicazioneLiquidazioneIvaModulo)
        modulo.TipoData = liqIva.TipoData

        ' The form's period code plus the year sets the date range for the taxable totals.
        Dim daData = ServiziStampeFiscali.GetDataInizialePeriodoByAnno(modulo.CodicePeriodo, anno)
        Dim aData = ServiziStampeFiscali.GetDataFinalePeriodoByAnno(modulo.CodicePeriodo, anno)
        CalcolaImponibili(daData, aData, modulo.TotaleOperazioniAttive, modulo.TotaleOperazioniPassive)

        modulo.IvaEsigibile = (liqIva.SommaDebito - liqIva.NonPagatoMesePrecedenteDebito - liqIva.ScissionePagamentiCredito - liqIva.RimborsoCompensazioneDebito - liqIva.VariazioniDebito)
        modulo.IvaDetratta = (liqIva.SommaCredito - liqIva.AccontoVersatoCredito - liqIva.VariazioniCredito - liqIva.MesePrecedenteCredito - liqIva.AnnoPrecedenteCredito - liqIva.ScissionePagamentiCredito)

        ' Only one of IvaDovuta and IvaCredito is set, and a zero balance goes to IvaCredito as 0.
        ' For example, esigibile 1000 and detratta 1500 give -500, so IvaCredito becomes 500.
        Dim iva As Decimal = (modulo.IvaEsigibile - modulo.IvaDetratta)
        If iva > 0 Then
            modulo.IvaDovuta = iva
        Else
            modulo.IvaCredito = Math.Abs(iva)
        End If

        modulo.DebitoPrecedente = liqIva.NonPagatoMesePrecedenteDebito
        modulo.RimborsoCompensazioneDebito = liqIva.RimborsoCompensazioneDebito
        modulo.BaseCalcoloCreditoPeriodoPrecedente = liqIva.MesePrecedenteCredito
        modulo.CreditoAnnoPrecedente = liqIva.AnnoPrecedenteCredito
        ' Always zero, because the settlement offers no source amount for it.
        modulo.VersamentiAutoUE = 0
        modulo.CreditiImposta = liqIva.VariazioniCredito
        modulo.InteressiDovuti = liqIva.ImportoInteresseTrimestraleDebito
        modulo.Acconto = liqIva.AccontoVersatoCredito
    End Sub

    Private Shared Sub CalcolaImponibili(daData As Date, aData As Date, ByRef operazioniAttive As Decimal, ByRef operazioniPassive As Decimal)
        ' prendo il riepilogo senza gli arrotondamneti per impossati, e senza le fatture non incassate
        Dim ds = LiquidazioneIvaDM.RiepilogoIva.GetDataSetRiepilogoIva(daData, aData, False, False, True, True, True, Nothing, Nothing)

        ' Sales are category "1" rows, and rows whose AcqstnRvrs is anything but "N" are left out.
        operazioniAttive = (From d In ds.RiepilogoIva Where d.Category = "1" AndAlso d.AcqstnRvrs = "N").Sum(Function(d) d.ImportoBase)
        ' le fatture di acquisto (category = 2) hanno importi base negativi
        operazioniPassive = -(From d In ds.RiepilogoIva Where d.Category = "2").Sum(Function(d) d.ImportoBase)
    End Sub

    Public Shared Sub CreaFileXml(nomeCompletoFile As String, moduliElaborati As IList(Of ComunicazioneLiquidazioneIvaModulo), codiceFiscaleDichiarante As String, codiceCarica As Integer?,
                                  codiceFiscale As String, annoImposta As Integer,
                                  partitaIva As String, partitaIvaControllante As String, ultimoMese As Integer?, liquidazioneGruppo As Boolean?,
                                  codiceFiscaleSocieta As String, firmaDichiarazione As Boolean, codiceFiscaleIntermediario As String, impegnoPresentazione As Integer?, dataImpegno As Date?, firmaIntermediario As Boolean?, Optional flagConferma As Boolean? = Nothing)
        Dim serviziComunicazioneLiquidazioneIva = New ServiziComunicazioneLiquidazioniPeriodicheIva

        Dim gruppo As Boolean?
        ' A Nothing or False flag both leave gruppo as Nothing, so the builder only ever receives
        ' True or Nothing. The same holds for firmaInt below.
        If liquidazioneGruppo Then
            gruppo = True
        End If

        Dim firmaInt As Boolean?
        If firmaIntermediario Then
            firmaInt = True
        End If

        ' The header and cover page are set before any module is added, and saving comes last.
        serviziComunicazioneLiquidazioneIva.SetIntestazione(codiceFiscaleDichiarante, codiceCarica)
        serviziComunicazioneLiquidazioneIva.SetFrontespizio(codiceFiscale, annoImposta,
                                                          partitaIva, partitaIvaControllante,
                                                          ultimoMese, gruppo,
                                                          codiceFiscaleDichiarante, codiceCarica, codiceFiscaleSocieta, firmaDichiarazione, codiceFiscaleIntermediario, impegnoPresentazione, dataImpegno, firmaInt, flagConferma)
        For Each modulo In moduliElaborati
            Dim periodo = ServiziStampeFiscali.GetPeriodo(modulo.CodicePeriodo)
            Dim meseInizio, meseFine As Integer?

            ' Monthly periods send only meseInizio, and quarterly periods send only meseFine as
            ' the quarter index. Any other TipoPeriodo sends neither.
            Select Case periodo.TipoPeriodo
                Case EnumModalitaIVA.Mensile
                    meseInizio = periodo.MeseInizio
                Case EnumModalitaIVA.Trimestrale
                    ' The quarter's last month divided by 3 gives 1 to 4, for example 9 / 3 = 3.
                    ' The fourth quarter is then sent as 5.
                    meseFine = CInt(periodo.MeseFine / 3)
                    If meseFine = 4 Then
                        meseFine = 5
                    End If
            End Select

            ' The module number is the form's 1-based position in the list, found with IndexOf.
            serviziComunicazioneLiquidazioneIva.AddModuloDatiContabili(moduliElaborati.IndexOf(modulo) + 1, meseInizio, meseFine, Nothing, Nothing, Nothing,
                                                                       modulo.TotaleOperazioniAttive,
                                                                       modulo.TotaleOperazioniPassive,
                                                                       modulo.IvaEsigibile,
                                                                       modulo.IvaDetratta,
                                                                       modulo.IvaDovuta,
                                                                       modulo.IvaCredito,
                                                                       modulo.DebitoPrecedente,
                                                                       modulo.CreditoPeriodoPrecedente,
                                                                       modulo.CreditoAnnoPrecedente,
                                                                       modulo.VersamentiAutoUE,
                                                                       modulo.CreditiImposta,
                                                                       modulo.InteressiDovuti,
                                                                       modulo.MetodoAcconto,
                                                                       modulo.Acconto,
                                                                       modulo.ImportoDaVersare,
                                                                       modulo.ImportoACredito)

        Next
        serviziComunicazioneLiquidazioneIva.SaveToXml(nomeCompletoFile, True)
    End Sub

    Public Shared Function BuildFileName(partitaIva As String, anno As Integer, periodo As String) As String
        ' Every "T0" in the period code is removed, so "T03" becomes "3" and the year and period
        ' are joined with no separator.
        Return String.Format("IT{0}_LI_{1}{2}", partitaIva, anno.ToString, periodo.Replace("T0", ""))
    End Function

End Class
