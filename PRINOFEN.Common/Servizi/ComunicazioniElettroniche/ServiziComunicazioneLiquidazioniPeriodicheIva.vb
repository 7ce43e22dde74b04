Imports System.Globalization
Imports System.Xml.Linq

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Writes the periodic VAT settlement communication (Comunicazione liquidazioni periodiche IVA) as the XML file the
    ''' tax agency takes: the header (Intestazione), the front page (Frontespizio) and one module of accounting data
    ''' (DatiContabili/Modulo, lines VP1-VP14) for each month or quarter. Values left Nothing, false flags and zero amounts
    ''' are not written; amounts have two decimals and a comma, dates are ddmmyyyy.
    ''' </summary>
    Public Class ServiziComunicazioneLiquidazioniPeriodicheIva

        ''' <summary>
        ''' Every element goes into this namespace, and SaveToXml declares it on the root with the
        ''' prefix iv, so element names appear as iv:Name.
        ''' </summary>
        Private Shared ReadOnly Ns As XNamespace = "urn:www.agenziaentrate.gov.it:specificheTecniche:sco:ivp"
        ''' <summary>
        ''' Written unchanged as the first child of Intestazione.
        ''' </summary>
        Private Const CODICE_FORNITURA As String = "IVP18"

        ''' <summary>
        ''' SetIntestazione and SetFrontespizio replace their element on each call, while
        ''' AddModuloDatiContabili only appends, so modules pile up across calls and nothing removes
        ''' them.
        ''' </summary>
        Private _Intestazione As XElement
        Private _Frontespizio As XElement
        Private ReadOnly _Moduli As New List(Of XElement)

        Public Sub SetIntestazione(codiceFiscaleDichiarante As String, codiceCarica As Integer?)
            ' Campo returns Nothing for a missing or blank value, and XElement skips Nothing
            ' content, so an absent CodiceCarica leaves no element at all.
            _Intestazione = New XElement(Ns + "Intestazione",
                                         New XElement(Ns + "CodiceFornitura", CODICE_FORNITURA),
                                         Campo("CodiceFiscaleDichiarante", codiceFiscaleDichiarante),
                                         Campo("CodiceCarica", codiceCarica))
        End Sub

        Public Sub SetFrontespizio(codiceFiscale As String, annoImposta As Integer, partitaIva As String, partitaIvaControllante As String,
                                   ultimoMese As Integer?, liquidazioneGruppo As Boolean?, codiceFiscaleDichiarante As String,
                                   codiceCaricaDichiarante As Integer?, codiceFiscaleSocieta As String, firmaDichiarazione As Boolean,
                                   codiceFiscaleIntermediario As String, impegnoPresentazione As Integer?, dataImpegno As Date?,
                                   firmaIntermediario As Boolean?, flagConferma As Boolean?)
            ' Children appear in argument order. AnnoImposta is a plain Integer, so it is written
            ' even when 0, since Campo drops only Nothing and blank strings; a False
            ' firmaDichiarazione is omitted like a Nothing flag.
            _Frontespizio = New XElement(Ns + "Frontespizio",
                                         Campo("CodiceFiscale", codiceFiscale),
                                         Campo("AnnoImposta", annoImposta),
                                         Campo("PartitaIVA", partitaIva),
                                         Campo("PIVAControllante", partitaIvaControllante),
                                         Campo("UltimoMese", ultimoMese),
                                         Flag("LiquidazioneGruppo", liquidazioneGruppo),
                                         Campo("CFDichiarante", codiceFiscaleDichiarante),
                                         Campo("CodiceCaricaDichiarante", codiceCaricaDichiarante),
                                         Campo("CodiceFiscaleSocieta", codiceFiscaleSocieta),
                                         Flag("FirmaDichiarazione", firmaDichiarazione),
                                         Campo("CFIntermediario", codiceFiscaleIntermediario),
                                         Campo("ImpegnoPresentazione", impegnoPresentazione),
                                         Campo("DataImpegno", If(dataImpegno.HasValue, dataImpegno.Value.ToString("ddMMyyyy"), Nothing)),
                                         Flag("FirmaIntermediario", firmaIntermediario),
                                         Flag("FlagConferma", flagConferma))
        End Sub

        ''' <summary>
        ''' A month's (mese) or a quarter's (trimestre, 5 for the last one) accounting data, in the order of lines VP2-VP14.
        ''' </summary>
        Public Sub AddModuloDatiContabili(numeroModulo As Integer, mese As Integer?, trimestre As Integer?, subfornitura As Integer?,
                                          eventiEccezionali As Integer?, operazioniStraordinarie As Integer?,
                                          totaleOperazioniAttive As Decimal, totaleOperazioniPassive As Decimal,
                                          ivaEsigibile As Decimal, ivaDetratta As Decimal, ivaDovuta As Decimal, ivaCredito As Decimal,
                                          debitoPrecedente As Decimal, creditoPeriodoPrecedente As Decimal, creditoAnnoPrecedente As Decimal,
                                          versamentiAutoUE As Decimal, creditiImposta As Decimal, interessiDovuti As Decimal,
                                          metodoAcconto As Integer?, acconto As Decimal, importoDaVersare As Decimal, importoACredito As Decimal)
            ' NumeroModulo is a plain Integer and always written, so a module whose amounts are
            ' all zero still appears with its number alone. Mese and Trimestre are independent:
            ' passing both writes both, and Nothing omits either. Campo keeps an Integer 0, unlike
            ' Importo, which drops a zero amount.
            _Moduli.Add(New XElement(Ns + "Modulo",
                                     Campo("NumeroModulo", numeroModulo),
                                     Campo("Mese", mese),
                                     Campo("Trimestre", trimestre),
                                     Campo("Subfornitura", subfornitura),
                                     Campo("EventiEccezionali", eventiEccezionali),
                                     Campo("OperazioniStraordinarie", operazioniStraordinarie),
                                     Importo("TotaleOperazioniAttive", totaleOperazioniAttive),
                                     Importo("TotaleOperazioniPassive", totaleOperazioniPassive),
                                     Importo("IvaEsigibile", ivaEsigibile),
                                     Importo("IvaDetratta", ivaDetratta),
                                     Importo("IvaDovuta", ivaDovuta),
                                     Importo("IvaCredito", ivaCredito),
                                     Importo("DebitoPrecedente", debitoPrecedente),
                                     Importo("CreditoPeriodoPrecedente", creditoPeriodoPrecedente),
                                     Importo("CreditoAnnoPrecedente", creditoAnnoPrecedente),
                                     Importo("VersamentiAutoUE", versamentiAutoUE),
                                     Importo("CreditiImposta", creditiImposta),
                                     Importo("InteressiDovuti", interessiDovuti),
                                     Campo("Metodo", metodoAcconto),
                                     Importo("Acconto", acconto),
                                     Importo("ImportoDaVersare", importoDaVersare),
                                     Importo("ImportoACredito", importoACredito)))
        End Sub

        ''' <summary>
        ''' Writes the file (UTF-8), indented when asked; the header and the front page must have been set.
        ''' </summary>
        Public Sub SaveToXml(nomeFile As String, indentato As Boolean)
            ' The check runs before the file is opened, so a missing part leaves any existing file
            ' untouched. No module is required: an empty list gives an empty DatiContabili
            ' element.
            If _Intestazione Is Nothing OrElse _Frontespizio Is Nothing Then
                Throw New InvalidOperationException("Intestazione e frontespizio della comunicazione non impostati.")
            End If
            ' Each module in the list becomes a child of DatiContabili in the order added. LINQ to
            ' XML copies an element that already has a parent, so elements parented by an earlier
            ' save are copied, not moved, and a second call writes the same content plus any new
            ' modules. The identificativo attribute is unqualified and fixed.
            Dim doc As New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
                                     New XElement(Ns + "Fornitura",
                                                  New XAttribute(XNamespace.Xmlns + "iv", Ns),
                                                  _Intestazione,
                                                  New XElement(Ns + "Comunicazione",
                                                               New XAttribute("identificativo", "00001"),
                                                               _Frontespizio,
                                                               New XElement(Ns + "DatiContabili", _Moduli))))
            ' None indents the output and DisableFormatting writes it without added whitespace;
            ' the UTF-8 declaration is written either way and an existing file is replaced.
            doc.Save(nomeFile, If(indentato, SaveOptions.None, SaveOptions.DisableFormatting))
        End Sub

        ''' <summary>
        ''' Any other value is written through XElement's own conversion, so an Integer 0 is kept;
        ''' only Nothing and empty or whitespace strings are dropped, for example "  " gives no
        ''' element.
        ''' </summary>
        Private Shared Function Campo(nome As String, valore As Object) As XElement
            If valore Is Nothing OrElse (TypeOf valore Is String AndAlso String.IsNullOrWhiteSpace(CStr(valore))) Then Return Nothing
            Return New XElement(Ns + nome, valore)
        End Function

        ''' <summary>
        ''' Nothing and False are both omitted and True is written as "1"; there is no way to write
        ''' a "0" flag.
        ''' </summary>
        Private Shared Function Flag(nome As String, valore As Boolean?) As XElement
            Return If(valore.GetValueOrDefault(), New XElement(Ns + nome, "1"), Nothing)
        End Function

        ''' <summary>
        ''' Only exact zero is dropped: 0.001 still gives "0,00", and a negative amount keeps its
        ''' minus sign. The invariant culture fixes the point as separator before it is swapped for
        ''' a comma, with no grouping, so 1234.5 gives "1234,50".
        ''' </summary>
        Private Shared Function Importo(nome As String, valore As Decimal) As XElement
            If valore = 0 Then Return Nothing
            Return New XElement(Ns + nome, valore.ToString("0.00", CultureInfo.InvariantCulture).Replace(".", ","))
        End Function

    End Class

End Namespace
