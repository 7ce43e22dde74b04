Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports PRINOFEN.Common.ErpHelper.CalcoloIvaHelper
Imports PRINOFEN.Common.ErpHelper

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Groups the entry points for incoming electronic invoices: a schema-probing summary reader,
    ''' an HTML export through a cached stylesheet, and a full mapping into DtoFatturaElettronica
    ''' that rebuilds lines, summary compensation and per-line tax. The three public entry points
    ''' share only the CAdES unwrapping step and the Shared stylesheet cache. No other state
    ''' survives between calls.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica

        ''' <summary>
        ''' Decimal places used when rounding line totals in SetPrezziAndSconti.
        ''' </summary>
        Private Const NUMERO_DECIMALI_IMPORTO As Integer = 2

        ''' <summary>
        ''' Holds the compiled stylesheet once FoglioStileAssosoftware has built it, and is Nothing
        ''' before the first read. Being Shared, it lives for the whole process, and no code here
        ''' resets it, so a changed resource is not picked up until the process restarts.
        ''' </summary>
        Private Shared _FoglioStileAssosoftware As Xsl.XslCompiledTransform = Nothing

        ''' <summary>
        ''' Tries each schema reader in a fixed order and keeps the first result that does not
        ''' throw. Errors from the earlier attempts are discarded. Any new reader goes into this
        ''' chain, and its position decides which schema wins when a file parses under more than
        ''' one.
        ''' </summary>
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(data As Byte(), firmatoCAdES As Boolean) As DatiFatturaElettronica
            ' Stays Nothing only if the reader that finally completes returns Nothing itself. A
            ' reader that returns normally ends the chain even when its result is empty, because
            ' only a thrown exception moves control to the next schema.
            Dim returnValue As DatiFatturaElettronica = Nothing

            Dim xmlContent As Byte()
            ' Drives the chain. Each later block runs only when this flag is True, meaning the
            ' previous attempt threw. Each block clears the flag before its own attempt, so only a
            ' failure of that attempt lets the next reader run.
            Dim haveException As Boolean = False

            ' A CAdES signed file is unwrapped first. Every reader below receives only the inner
            ' XML.
            If firmatoCAdES Then
                ' Unwrapping happens once, before any reader runs. If it throws, no reader is
                ' tried and the exception goes straight to the caller. A caller passing True for
                ' an unsigned file therefore never reaches the schema chain.
                xmlContent = ServiziFirmaDigitale.GetContenutoSbustatoCAdESsha256(data)
            Else
                xmlContent = data
            End If

            ' The first attempt uses the 1.2 reader. The exception object is not kept or logged.
            ' Only the fact that an exception occurred is recorded for the next block.
            Try
                returnValue = ServiziFatturazioneElettronica1dot2.LeggiDatiFatturaElettronicaDaXml(xmlContent)
            Catch ex As System.Exception
                haveException = True
            End Try

            If haveException Then
                ' Cleared before the simplified reader runs. Without this reset the flag would
                ' stay True even if this reader succeeded, and every later block would run and
                ' overwrite returnValue.
                haveException = False

                Try
                    returnValue = ServiziFatturazioneElettronicaSemplificata.LeggiDatiFatturaElettronicaDaXml(xmlContent)
                Catch ex As Exception
                    haveException = True
                End Try
            End If


            If haveException Then
                haveException = False

                Try
                    returnValue = ServiziFatturazioneElettronica1dot2dot1.LeggiDatiFatturaElettronicaDaXml(xmlContent)
                Catch ex As Exception
                    haveException = True
                End Try
            End If

            If haveException Then
                haveException = False

                Try
                    returnValue = ServiziFatturazioneElettronica1dot2dot2.LeggiDatiFatturaElettronicaDaXml(xmlContent)
                Catch ex As Exception
                    haveException = True
                End Try
            End If

            If haveException Then
                haveException = False

                Try
                    returnValue = ServiziFatturazioneElettronica1dot2dot3.LeggiDatiFatturaElettronicaDaXml(xmlContent)
                Catch ex As Exception
                    haveException = True
                End Try
            End If

            If haveException Then
                haveException = False

                Try
                    returnValue = ServiziFatturazioneElettronicaSemplificata1dot0dot1.LeggiDatiFatturaElettronicaDaXml(xmlContent)
                Catch ex As Exception
                    haveException = True
                End Try
            End If

            ' This last attempt has no Try, so if every reader fails, the exception from the 1.0.2
            ' simplified reader is what reaches the caller.
            If haveException Then
                returnValue = ServiziFatturazioneElettronicaSemplificata1dot0dot2.LeggiDatiFatturaElettronicaDaXml(xmlContent)
            End If


            ' Holds the result of the first reader that completed. Earlier failures leave no trace
            ' in it, so the caller cannot tell which schema matched from this value alone.
            Return returnValue
        End Function


        ''' <summary>
        ''' Compiled on first use and then shared across every later call in the process.
        ''' </summary>
        Public Shared ReadOnly Property FoglioStileAssosoftware As Xsl.XslCompiledTransform
            Get
                ' The check is on the Shared field, so the temporary-file work and the compilation
                ' run only while no compiled stylesheet is stored. After the first success every
                ' call returns the same instance.
                If _FoglioStileAssosoftware Is Nothing Then
                    ' The stylesheet resource is written to a temporary file because CompilaXsl
                    ' takes a file path. The file is removed once the stylesheet is compiled.
                    Dim tempFilePath As String = AppFx.Utils.FileSystemUtils.CreaNomeFilePerCartellaTemporanea("xsl")
                    ' File.WriteAllText writes the resource string as UTF-8 without a byte order
                    ' mark, and it replaces any file already at that path.
                    File.WriteAllText(tempFilePath, My.Resources.FoglioStileAssoSoftware)
                    _FoglioStileAssosoftware = AppFx.Utils.XmlUtils.CompilaXsl(tempFilePath)
                    ' Deletion comes only after compilation succeeds. If CompilaXsl throws, this
                    ' line is not reached, the temporary file stays on disk, and the field stays
                    ' Nothing, so the next read tries the whole sequence again.
                    File.Delete(tempFilePath)
                End If
                Return _FoglioStileAssosoftware
            End Get
        End Property

        ''' <summary>
        ''' Writes the invoice as HTML using the compiled stylesheet. Signed input is unwrapped
        ''' first, as in the readers.
        ''' </summary>
        Public Shared Sub EsportaFatturaElettronicaInHtml(data() As Byte, firmatoCAdES As Boolean, outputFilePath As String)
            Dim xmlContent() As Byte
            If firmatoCAdES Then
                xmlContent = ServiziFirmaDigitale.GetContenutoSbustatoCAdESsha256(data)
            Else
                xmlContent = data
            End If

            ' Uses the Shared compiled transform, so the first export in a process also pays the
            ' cost of compiling the stylesheet. The caller's data array is passed unchanged when
            ' it is not signed.
            AppFx.Utils.XmlUtils.XmlToHtml(xmlContent, FoglioStileAssosoftware, outputFilePath, False)
        End Sub

        ''' <summary>
        ''' Maps a full invoice into DtoFatturaElettronica using only the 1.2.3 schema classes. It
        ''' throws ApplicationException when the root element cannot be deserialized with that type.
        ''' </summary>
        Public Shared Function LeggiDatiFatturaElettronica(data() As Byte, firmatoCAdES As Boolean) As DtoFatturaElettronica
            Dim xmlContent() As Byte
            If firmatoCAdES Then
                xmlContent = ServiziFirmaDigitale.GetContenutoSbustatoCAdESsha256(data)
            Else
                xmlContent = data
            End If

            ' The stream wraps the unwrapped bytes directly, so the reader starts at the first
            ' byte of the XML.
            Dim msFattura As New System.IO.MemoryStream(xmlContent)
            ' This instance is used only to obtain the type for the serializer. It is replaced by
            ' the deserialized object before any field is read.
            Dim rootInstance As New ServiziFatturazioneElettronica1dot2dot3.FatturaElettronicaType
            ' The serializer is built for the 1.2.3 root type only. Files of other schema versions
            ' reach the mapping below only if their root element is accepted by this type.
            Dim serializer As New XmlSerializer(rootInstance.GetType())
            Using xmlReader As XmlReader = XmlReader.Create(msFattura)
                ' CanDeserialize checks only the root element the reader is positioned on. A file
                ' that passes can still fail inside Deserialize.
                If serializer.CanDeserialize(xmlReader) Then
                    ' Deserialize continues from the position where CanDeserialize left the
                    ' reader, which is on the root element.
                    rootInstance = CType(serializer.Deserialize(xmlReader), ServiziFatturazioneElettronica1dot2dot3.FatturaElettronicaType)
                Else
                    Throw New System.ApplicationException("Il file non risponde alle specifiche della FatturaPA 1.2.2. Impossibile continuare.")
                End If
            End Using

            ' Every DTO field is filled from rootInstance inside the With block. Sub-objects for
            ' addresses and representatives are recreated even though the DTO already has defaults
            ' for them.
            Dim dto As New DtoFatturaElettronica

            With dto
                ' Only the first FatturaElettronicaBody is read; any further bodies in the same
                ' file are ignored.
                .TipoDocumentoFatturaPA = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.TipoDocumento.ToString
                ' TipoDocumento.ToString gives the enum member name, so a TD04 document stores
                ' "TD04" here.
                .Numero = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.Numero
                .Data = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.Data

                ' The deserialized Causale value replaces the DTO's default list as is. If the
                ' serializer produced Nothing for an absent element, Causali becomes Nothing.
                .Causali = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.Causale
                ' Only TD04 marks a credit note; every other document type gives False.
                .IsNotaCredito = (rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.TipoDocumento = ServiziFatturazioneElettronica1dot2dot3.TipoDocumentoType.TD04)
                ' True when at least one DatiRitenuta entry exists. Checking for Nothing first is
                ' needed because an absent repeated element leaves the array unset rather than
                ' empty.
                .HasRitenuta = (rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiRitenuta IsNot Nothing AndAlso rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiRitenuta.Any())

                ' When DatiBollo is present without an amount, 2 is assigned. When DatiBollo is
                ' absent, ImportoBollo stays at 0.
                If rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiBollo IsNot Nothing Then
                    If rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiBollo.ImportoBolloSpecified Then
                        .ImportoBollo = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiBollo.ImportoBollo
                    Else
                        .ImportoBollo = 2
                    End If
                End If


                ' Reset before the choice loop so that name parts absent from the XML stay empty.
                ' When the choice lists the same kind twice, the later item overwrites the earlier
                ' one.
                .FornitoreDenominazione = String.Empty
                .FornitoreNome = String.Empty
                .FornitoreCognome = String.Empty
                ' Anagrafica is an XML choice. ItemsElementName(y) tells which field Items(y)
                ' holds, so both arrays are read with the same index.
                For y As Integer = 0 To rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.ItemsElementName.Count - 1
                    Select Case rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.ItemsElementName(y)
                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Denominazione
                            .FornitoreDenominazione = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Items(y)

                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Nome
                            .FornitoreNome = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Items(y)

                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Cognome
                            .FornitoreCognome = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Items(y)
                    End Select
                Next

                ' Sede is read without a Nothing check, so the supplier's registered office must
                ' be present in the XML. Only NumeroCivico and Provincia are turned into empty
                ' strings when absent. The other address fields are copied as deserialized.
                .FornitoreSedeLegale = New DtoFatturaElettronica.DtoFatturaElettronicaIndirizzo
                With .FornitoreSedeLegale
                    .Indirizzo = rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.Indirizzo
                    .NumeroCivico = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.NumeroCivico, String.Empty)
                    .CAP = rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.CAP
                    .Comune = rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.Comune
                    .Provincia = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.Provincia, String.Empty)
                    .CodiceIsoNazione = rootInstance.FatturaElettronicaHeader.CedentePrestatore.Sede.Nazione
                End With

                ' Always created, even when the XML has none, so callers test IsEmpty instead of
                ' Nothing. The same holds for the fiscal representative and for the customer
                ' equivalents.
                .FornitoreStabileOrganizzazione = New DtoFatturaElettronica.DtoFatturaElettronicaIndirizzo
                ' When the permanent establishment is absent, the address object created just
                ' above keeps all its fields empty, and its IsEmpty is True.
                If rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione IsNot Nothing Then

                    With .FornitoreStabileOrganizzazione
                        .Indirizzo = rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.Indirizzo
                        .NumeroCivico = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.NumeroCivico, String.Empty)
                        .CAP = rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.CAP
                        .Comune = rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.Comune
                        .Provincia = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.Provincia, String.Empty)
                        .CodiceIsoNazione = rootInstance.FatturaElettronicaHeader.CedentePrestatore.StabileOrganizzazione.Nazione
                    End With
                End If


                .FornitoreRappresentanteFiscale = New DtoFatturaElettronica.DtoFatturaElettronicaRappresentanteFiscale
                ' The supplier's fiscal representative is read from DatiAnagrafici, unlike the
                ' customer's. Its IdFiscaleIVA is read without a Nothing check, so it must be
                ' present whenever the representative is.
                If rootInstance.FatturaElettronicaHeader.RappresentanteFiscale IsNot Nothing Then
                    With .FornitoreRappresentanteFiscale
                        .CodiceIsoNazionePartitaIva = rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.IdFiscaleIVA.IdPaese
                        .PartitaIva = rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.IdFiscaleIVA.IdCodice
                        .Denominazione = String.Empty
                        .Nome = String.Empty
                        .Cognome = String.Empty
                        For y As Integer = 0 To rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.Anagrafica.ItemsElementName.Count - 1
                            Select Case rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.Anagrafica.ItemsElementName(y)
                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Denominazione
                                    .Denominazione = rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.Anagrafica.Items(y)

                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Nome
                                    .Nome = rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.Anagrafica.Items(y)

                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Cognome
                                    .Cognome = rootInstance.FatturaElettronicaHeader.RappresentanteFiscale.DatiAnagrafici.Anagrafica.Items(y)
                            End Select
                        Next
                    End With
                End If

                ' IdFiscaleIVA is read without a Nothing check, so the supplier must have a VAT
                ' ID. The customer's VAT ID, by contrast, is handled as optional further below.
                .FornitoreCodiceIsoNazionePartitaIva = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.IdFiscaleIVA.IdPaese
                .FornitorePartitaIva = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.IdFiscaleIVA.IdCodice
                .FornitoreCodiceFiscale = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.CodiceFiscale, String.Empty)
                ' RegimeFiscale.ToString gives the enum member name, so the regime code is stored
                ' as text.
                .FornitoreRegimeFiscale = rootInstance.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.RegimeFiscale.ToString
                ' When Contatti is absent, the three contact fields keep their default empty
                ' strings.
                If rootInstance.FatturaElettronicaHeader.CedentePrestatore.Contatti IsNot Nothing Then
                    .FornitoreTelefono = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.Contatti.Telefono, String.Empty)
                    .FornitoreFax = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.Contatti.Fax, String.Empty)
                    .FornitoreEmail = If(rootInstance.FatturaElettronicaHeader.CedentePrestatore.Contatti.Email, String.Empty)
                End If

                ' Unlike the supplier block, the customer name fields are not reset before the
                ' loop. They rely on the DTO's String.Empty defaults, and a later item of the same
                ' kind still overwrites an earlier one.
                For y As Integer = 0 To rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.Anagrafica.ItemsElementName.Count - 1
                    Select Case rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.Anagrafica.ItemsElementName(y)
                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Denominazione
                            .ClienteDenominazione = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.Anagrafica.Items(y)

                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Nome
                            .ClienteNome = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.Anagrafica.Items(y)

                        Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType.Cognome
                            .ClienteCognome = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.Anagrafica.Items(y)
                    End Select
                Next

                ' The customer's registered office is, like the supplier's, read without a Nothing
                ' check. NumeroCivico and Provincia fall back to empty strings, and the other
                ' fields are copied directly.
                .ClienteSedeLegale = New DtoFatturaElettronica.DtoFatturaElettronicaIndirizzo
                With .ClienteSedeLegale
                    .Indirizzo = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.Indirizzo
                    .NumeroCivico = If(rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.NumeroCivico, String.Empty)
                    .CAP = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.CAP
                    .Comune = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.Comune
                    .Provincia = If(rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.Provincia, String.Empty)
                    .CodiceIsoNazione = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.Sede.Nazione
                End With


                .ClienteStabileOrganizzazione = New DtoFatturaElettronica.DtoFatturaElettronicaIndirizzo
                ' When the customer's permanent establishment is absent, the fresh address object
                ' keeps all fields empty and reports IsEmpty.
                If rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione IsNot Nothing Then
                    With .ClienteStabileOrganizzazione
                        .Indirizzo = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.Indirizzo
                        .NumeroCivico = If(rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.NumeroCivico, String.Empty)
                        .CAP = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.CAP
                        .Comune = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.Comune
                        .Provincia = If(rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.Provincia, String.Empty)
                        .CodiceIsoNazione = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.StabileOrganizzazione.Nazione
                    End With
                End If

                .ClienteRappresentanteFiscale = New DtoFatturaElettronica.DtoFatturaElettronicaRappresentanteFiscale
                If rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale IsNot Nothing Then
                    With .ClienteRappresentanteFiscale
                        .CodiceIsoNazionePartitaIva = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.IdFiscaleIVA.IdPaese
                        .PartitaIva = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.IdFiscaleIVA.IdCodice
                        .Denominazione = String.Empty
                        .Nome = String.Empty
                        .Cognome = String.Empty
                        ' The customer's fiscal representative stores its name choice directly on
                        ' the element, not under DatiAnagrafici, and uses ItemsChoiceType1.
                        For y As Integer = 0 To rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.ItemsElementName.Count - 1
                            Select Case rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.ItemsElementName(y)
                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType1.Denominazione
                                    .Denominazione = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.Items(y)

                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType1.Nome
                                    .Nome = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.Items(y)

                                Case ServiziFatturazioneElettronica1dot2dot3.ItemsChoiceType1.Cognome
                                    .Cognome = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.RappresentanteFiscale.Items(y)
                            End Select
                        Next
                    End With
                End If

                ' The customer's VAT ID is optional. Without it both fields become empty strings,
                ' and the customer is identified by CodiceFiscale alone.
                If rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.IdFiscaleIVA IsNot Nothing Then
                    .ClienteCodiceIsoNazionePartitaIva = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.IdFiscaleIVA.IdPaese
                    .ClientePartitaIva = rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.IdFiscaleIVA.IdCodice
                Else
                    .ClienteCodiceIsoNazionePartitaIva = String.Empty
                    .ClientePartitaIva = String.Empty
                End If

                ' CodiceFiscale is optional for the customer, so a missing value becomes an empty
                ' string.
                .ClienteCodiceFiscale = If(rootInstance.FatturaElettronicaHeader.CessionarioCommittente.DatiAnagrafici.CodiceFiscale, String.Empty)

                ' A new list replaces the default, so calling this method always yields only lines
                ' built here. vettoreSconti is created once and reused for every line, which is
                ' why it is cleared at the start of each iteration.
                .Dettagli = New List(Of DtoFatturaElettronica.DtoFatturaElettronicaDettaglio)
                Dim vettoreSconti As New List(Of Decimal)

                ' Lines are processed in XML order. NumeroDettaglio comes from the file's
                ' NumeroLinea, not from the position in the list, so numbering gaps or duplicates
                ' in the file carry over.
                For Each dettaglioFattura In rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DettaglioLinee
                    Dim dtoDettaglio As New DtoFatturaElettronica.DtoFatturaElettronicaDettaglio
                    .Dettagli.Add(dtoDettaglio)
                    With dtoDettaglio
                        .TipoDettaglio = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnTipoDettaglio.BeniOServizi
                        .NumeroDettaglio = dettaglioFattura.NumeroLinea


                        'Dettaglio ordine di acquisto
                        Dim datiOrdineAcquisto As ServiziFatturazioneElettronica1dot2dot3.DatiDocumentiCorrelatiType
                        ' When the document has no purchase order references at all, the line gets
                        ' none. Otherwise a reference without line numbers applies to every line.
                        If rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiOrdineAcquisto IsNot Nothing Then
                            ' Takes the first purchase order whose RiferimentoNumeroLinea is
                            ' absent, which covers the whole document, or lists this line. XML
                            ' order decides when several match.
                            datiOrdineAcquisto = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiOrdineAcquisto.Where(Function(f) f.RiferimentoNumeroLinea Is Nothing OrElse f.RiferimentoNumeroLinea.Contains(dettaglioFattura.NumeroLinea)).FirstOrDefault
                        Else
                            datiOrdineAcquisto = Nothing
                        End If

                        'Dettaglio DDT
                        Dim datiDdt As ServiziFatturazioneElettronica1dot2dot3.DatiDDTType
                        If rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiDDT IsNot Nothing Then
                            ' DDT lookup follows the same rule as the purchase order: a
                            ' whole-document reference, or one naming this line, and the first one
                            ' in XML order wins.
                            datiDdt = rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiDDT.Where(Function(f) f.RiferimentoNumeroLinea Is Nothing OrElse f.RiferimentoNumeroLinea.Contains(dettaglioFattura.NumeroLinea)).FirstOrDefault
                        Else
                            datiDdt = Nothing
                        End If


                        'Imposto propietà ordine acquisto
                        If datiOrdineAcquisto IsNot Nothing Then
                            ' OrdineAcquistoData is Nothing when the order date is absent. NumItem
                            ' becomes an empty string when missing, while IdDocumento is copied as
                            ' is.
                            .OrdineAcquistoNumero = datiOrdineAcquisto.IdDocumento
                            .OrdineAcquistoData = GetDateIfSpecified(datiOrdineAcquisto.DataSpecified, datiOrdineAcquisto.Data)
                            .OrdineAcquistoItem = If(datiOrdineAcquisto.NumItem, String.Empty)
                        Else
                            .OrdineAcquistoNumero = String.Empty
                            .OrdineAcquistoData = Nothing
                            .OrdineAcquistoItem = String.Empty
                        End If

                        'Imposto propietà ordine ddt
                        If datiDdt IsNot Nothing Then
                            ' DataDDT is copied directly, without a Specified check, so the
                            ' delivery note date is taken as always present.
                            .DdtNumero = datiDdt.NumeroDDT
                            .DdtData = datiDdt.DataDDT
                        Else
                            .DdtNumero = String.Empty
                            .DdtData = Nothing
                        End If


                        'Determino codici articolo
                        If dettaglioFattura.CodiceArticolo IsNot Nothing Then
                            ' Article codes are picked by CodiceTipo "AswArtFor" (supplier) and
                            ' "AswArtCli" (customer). The first match wins, and it is empty when
                            ' there is none.
                            .CodiceArticoloFornitore = dettaglioFattura.CodiceArticolo.Where(Function(f) f.CodiceTipo = "AswArtFor").Select(Function(g) If(g.CodiceValore, String.Empty)).DefaultIfEmpty(String.Empty).First
                            .CodiceArticoloCliente = dettaglioFattura.CodiceArticolo.Where(Function(f) f.CodiceTipo = "AswArtCli").Select(Function(g) If(g.CodiceValore, String.Empty)).DefaultIfEmpty(String.Empty).First
                        Else
                            .CodiceArticoloFornitore = String.Empty
                            .CodiceArticoloCliente = String.Empty
                        End If

                        ' Descrizione is copied without a fallback. UnitaMisura and the two period
                        ' dates get empty or Nothing values when absent.
                        .Descrizione = dettaglioFattura.Descrizione
                        .UnitaMisura = If(dettaglioFattura.UnitaMisura, String.Empty)
                        .DataInizioPeriodo = GetDateIfSpecified(dettaglioFattura.DataInizioPeriodoSpecified, dettaglioFattura.DataInizioPeriodo)
                        .DataFinePeriodo = GetDateIfSpecified(dettaglioFattura.DataFinePeriodoSpecified, dettaglioFattura.DataFinePeriodo)


                        'Riferimenti per determinazione natura iva
                        .IvaAliquota = dettaglioFattura.AliquotaIVA
                        ' Natura is stored as its enum member name. The summary merge below builds
                        ' CodiceNatura with the same ToString, and the compensation step pairs
                        ' lines to summaries by comparing these strings.
                        .IvaNatura = If(dettaglioFattura.NaturaSpecified, dettaglioFattura.Natura.ToString, String.Empty)
                        Dim rie As ServiziFatturazioneElettronica1dot2dot3.DatiRiepilogoType
                        ' The matching summary row is found by natura when the line has one.
                        ' Otherwise it is found by rate among rows with no natura. Only the first
                        ' match is used for esigibilità and the legal reference.
                        If dettaglioFattura.NaturaSpecified Then
                            ' Each line is expected to find a matching summary row, because rie is
                            ' read below without a Nothing check. The lambda captures
                            ' dettaglioFattura, but FirstOrDefault runs immediately, so the
                            ' capture does not outlive the iteration.
                            rie = rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DatiRiepilogo.Where(Function(f) f.NaturaSpecified AndAlso f.Natura = dettaglioFattura.Natura).FirstOrDefault
                        Else
                            rie = rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DatiRiepilogo.Where(Function(f) (Not f.NaturaSpecified) AndAlso f.AliquotaIVA = dettaglioFattura.AliquotaIVA).FirstOrDefault
                        End If
                        ' If esigibilità is absent or has an unlisted value, the line defaults to
                        ' Immediata.
                        If rie.EsigibilitaIVASpecified Then
                            ' The three schema codes I, D and S map one to one. Every other value
                            ' falls to Immediata.
                            Select Case rie.EsigibilitaIVA
                                Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.I
                                    .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                                Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.D
                                    .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Differita
                                Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.S
                                    .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.ScissioneDeiPagamenti
                                Case Else
                                    .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                            End Select
                        Else
                            .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                        End If
                        ' The legal reference comes from the summary row, not from the line. An
                        ' absent reference becomes an empty string.
                        .IvaRiferimentoNormativo = If(rie.RiferimentoNormativo, String.Empty)
                        ' True only when the line's Ritenuta element is present and equals SI. An
                        ' absent element counts as not subject.
                        .SoggettoARitenuta = (dettaglioFattura.RitenutaSpecified AndAlso dettaglioFattura.Ritenuta = ServiziFatturazioneElettronica1dot2dot3.RitenutaType.SI)

                        'Determinazione dati gestionali (Assosoftware Contropartita/Centro di costo)
                        If dettaglioFattura.AltriDatiGestionali IsNot Nothing Then
                            ' Account and cost centre come from AltriDatiGestionali with TipoDato
                            ' "AswConCont" and "AswCenCost". The first match wins, and it is empty
                            ' when there is none.
                            .CodiceContropartita = dettaglioFattura.AltriDatiGestionali.Where(Function(f) f.TipoDato = "AswConCont").Select(Function(g) If(g.RiferimentoTesto, String.Empty)).DefaultIfEmpty(String.Empty).First
                            ' Uses the same first-match rule as the supplier account above, for
                            ' the cost centre code.
                            .CodiceCentroDiCosto = dettaglioFattura.AltriDatiGestionali.Where(Function(f) f.TipoDato = "AswCenCost").Select(Function(g) If(g.RiferimentoTesto, String.Empty)).DefaultIfEmpty(String.Empty).First
                        Else
                            .CodiceContropartita = String.Empty
                            .CodiceCentroDiCosto = String.Empty
                        End If


                        'Determinazione sconti e maggiorazioni dettaglio fattura
                        vettoreSconti.Clear()
                        ' Only entries that carry a percentage are added, in XML order. Entries
                        ' given only as an amount are skipped, so their effect reaches the line
                        ' only through the total mismatch handled in SetPrezziAndSconti.
                        If dettaglioFattura.ScontoMaggiorazione IsNot Nothing Then
                            For Each s In dettaglioFattura.ScontoMaggiorazione.Where(Function(f) f.PercentualeSpecified)
                                vettoreSconti.Add(s.Percentuale)
                            Next
                        End If

                        ' The list is padded to three so the indexes below always exist. Any
                        ' percentages after the third are not passed on.
                        While vettoreSconti.Count < 3
                            ' For example, one percentage of 10 becomes {10, 0, 0}. Four
                            ' percentages 5, 5, 5, 5 pass only the first three. The fourth is then
                            ' reflected only if the recomputed price differs from PrezzoTotale and
                            ' the total wins.
                            vettoreSconti.Add(0)
                        End While

                        ' A missing quantity is treated as 1.
                        dtoDettaglio.SetPrezziAndSconti(If(dettaglioFattura.QuantitaSpecified, dettaglioFattura.Quantita, 1), dettaglioFattura.PrezzoUnitario,
                                                        vettoreSconti(0), vettoreSconti(1), vettoreSconti(2),
                                                        dettaglioFattura.PrezzoTotale)
                    End With

                Next


                'Carica cassa previdenziale
                If rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiCassaPrevidenziale IsNot Nothing Then
                    ' Each fund entry in the XML becomes its own line. They are added after all
                    ' goods lines and before any compensation line.
                    For Each cassaPrevidenziale As ServiziFatturazioneElettronica1dot2dot3.DatiCassaPrevidenzialeType In rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.DatiCassaPrevidenziale
                        Dim dtoDettaglioCassaPrevidenziale As New DtoFatturaElettronica.DtoFatturaElettronicaDettaglio
                        .Dettagli.Add(dtoDettaglioCassaPrevidenziale)
                        With dtoDettaglioCassaPrevidenziale
                            .TipoDettaglio = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnTipoDettaglio.CassaPrevidenziale
                            .NumeroDettaglio = dto.Dettagli.Max(Function(f) f.NumeroDettaglio) + 1

                            ' Fund lines carry no order, delivery note or article references.
                            ' These fields are set to empty strings or Nothing explicitly rather
                            ' than left to defaults.
                            .OrdineAcquistoNumero = String.Empty
                            .OrdineAcquistoData = Nothing
                            .OrdineAcquistoItem = String.Empty

                            .DdtNumero = String.Empty
                            .DdtData = Nothing

                            .CodiceArticoloFornitore = String.Empty
                            .CodiceArticoloCliente = String.Empty

                            ' The description is a fixed text per fund code. A code not listed
                            ' here falls back to its enum member name.
                            Select Case cassaPrevidenziale.TipoCassa
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC01
                                    .Descrizione = "TC01 - Cassa nazionale previdenza e assistenza avvocati e procuratori legali "
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC02
                                    .Descrizione = "TC02 - Cassa previdenza dottori commercialisti"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC03
                                    .Descrizione = "TC03 - Cassa previdenza e assistenza geometri"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC04
                                    .Descrizione = "TC04 - Cassa nazionale previdenza e assistenza ingegneri e architetti liberi professionisti"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC05
                                    .Descrizione = "TC05 - Cassa nazionale del notariato"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC06
                                    .Descrizione = "TC06 - Cassa nazionale previdenza e assistenza ragionieri e periti commerciali"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC07
                                    .Descrizione = "TC07 - Ente nazionale assistenza agenti e rappresentanti di commercio (ENASARCO)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC08
                                    .Descrizione = "TC08 - Ente nazionale previdenza e assistenza consulenti del lavoro (ENPACL)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC09
                                    .Descrizione = "TC09 - Ente nazionale previdenza e assistenza medici (ENPAM)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC10
                                    .Descrizione = "TC10 - Ente nazionale previdenza e assistenza farmacisti (ENPAF)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC11
                                    .Descrizione = "TC11 - Ente nazionale previdenza e assistenza veterinari (ENPAV)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC12
                                    .Descrizione = "TC12 - Ente nazionale previdenza e assistenza impiegati dell'agricoltura (ENPAIA)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC13
                                    .Descrizione = "TC13 - Fondo previdenza impiegati imprese di spedizione e agenzie marittime"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC14
                                    .Descrizione = "TC14 - Istituto nazionale previdenza giornalisti italiani (INPGI)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC15
                                    .Descrizione = "TC15 - Opera nazionale assistenza orfani sanitari italiani (ONAOSI)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC16
                                    .Descrizione = "TC16 - Cassa autonoma assistenza integrativa giornalisti italiani (CASAGIT)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC17
                                    .Descrizione = "TC17 - Ente previdenza periti industriali e periti industriali laureati (EPPI)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC18
                                    .Descrizione = "TC18 - Ente previdenza e assistenza pluricategoriale (EPAP)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC19
                                    .Descrizione = "TC19 - Ente nazionale previdenza e assistenza biologi (ENPAB)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC20
                                    .Descrizione = "TC20 - Ente nazionale previdenza e assistenza professione infermieristica (ENPAPI)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC21
                                    .Descrizione = "TC21 - Ente nazionale previdenza e assistenza psicologi (ENPAP)"
                                Case ServiziFatturazioneElettronica1dot2dot3.TipoCassaType.TC22
                                    .Descrizione = "TC22 - INPS"
                                Case Else
                                    .Descrizione = cassaPrevidenziale.TipoCassa.ToString
                            End Select


                            ' A fund line has no unit of measure or period, so these are cleared.
                            .UnitaMisura = String.Empty
                            .DataInizioPeriodo = Nothing
                            .DataFinePeriodo = Nothing

                            'Riferimenti per determinazione natura iva
                            .IvaAliquota = cassaPrevidenziale.AliquotaIVA
                            ' Natura is stored as its enum member name, the same form used to
                            ' build the merged summary keys.
                            .IvaNatura = If(cassaPrevidenziale.NaturaSpecified, cassaPrevidenziale.Natura.ToString, String.Empty)
                            Dim rie As ServiziFatturazioneElettronica1dot2dot3.DatiRiepilogoType
                            ' Same summary lookup as for goods lines: by natura when present,
                            ' otherwise by rate among rows without natura.
                            If cassaPrevidenziale.NaturaSpecified Then
                                rie = rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DatiRiepilogo.Where(Function(f) f.NaturaSpecified AndAlso f.Natura = cassaPrevidenziale.Natura).FirstOrDefault
                            Else
                                rie = rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DatiRiepilogo.Where(Function(f) (Not f.NaturaSpecified) AndAlso f.AliquotaIVA = cassaPrevidenziale.AliquotaIVA).FirstOrDefault
                            End If
                            ' The esigibilità mapping matches the one for goods lines. Any absent
                            ' or unlisted value becomes Immediata. The matching summary row must
                            ' exist, as rie is read without a Nothing check.
                            If rie.EsigibilitaIVASpecified Then
                                Select Case rie.EsigibilitaIVA
                                    Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.I
                                        .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                                    Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.D
                                        .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Differita
                                    Case ServiziFatturazioneElettronica1dot2dot3.EsigibilitaIVAType.S
                                        .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.ScissioneDeiPagamenti
                                    Case Else
                                        .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                                End Select
                            Else
                                .IvaEsigibilita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnIvaEsigibilita.Immediata
                            End If
                            .IvaRiferimentoNormativo = If(rie.RiferimentoNormativo, String.Empty)
                            ' True only when the fund entry's Ritenuta is present and equals SI.
                            .SoggettoARitenuta = (cassaPrevidenziale.RitenutaSpecified AndAlso cassaPrevidenziale.Ritenuta = ServiziFatturazioneElettronica1dot2dot3.RitenutaType.SI)


                            ' The fund contribution becomes one line with quantity 1, no
                            ' discounts, and the contribution as both unit price and total.
                            .SetPrezziAndSconti(1, cassaPrevidenziale.ImportoContributoCassa, 0, 0, 0, cassaPrevidenziale.ImportoContributoCassa)
                        End With
                    Next
                End If


                'Ricreo le righe compensative di bilanciamento dell'iva imposta dalla P.A.

                ' *Valorizzo la lista con il riepilogo iva ricevuto
                Dim riepiloghi As New List(Of DettaglioRiepilogoIva)
                ' Summary rows are merged by rate and natura code, summing taxable amount and tax.
                ' SingleOrDefault cannot find two matches, because a key is only added when it is
                ' not found.
                For Each r In rootInstance.FatturaElettronicaBody.First.DatiBeniServizi.DatiRiepilogo
                    ' For example, two rows at rate 22 without natura, of 100.00/22.00 and
                    ' 50.00/11.00, merge into one entry of 150.00/33.00. A row at 0 with a natura
                    ' is kept apart from a row at 0 with none, because CodiceNatura differs.
                    Dim dettaglioRiepilogo As DettaglioRiepilogoIva = riepiloghi.SingleOrDefault(Function(f) f.Aliquota = r.AliquotaIVA AndAlso f.CodiceNatura = If(r.NaturaSpecified, r.Natura.ToString, String.Empty))
                    If dettaglioRiepilogo Is Nothing Then
                        dettaglioRiepilogo = New DettaglioRiepilogoIva
                        With dettaglioRiepilogo
                            .Aliquota = r.AliquotaIVA
                            .CodiceNatura = If(r.NaturaSpecified, r.Natura.ToString, String.Empty)
                            .Imponibile = 0
                            .Imposta = 0
                        End With
                        riepiloghi.Add(dettaglioRiepilogo)
                    End If
                    With dettaglioRiepilogo
                        .Imponibile += r.ImponibileImporto
                        .Imposta += r.Imposta
                    End With
                Next

                '- Valorizzo i dettagli di compensazione nel dto
                '- Valorizzo una lista usata per il calcolo dell'imposta del dettaglio (utilizzata successivamente per riconciliare il dettaglio)
                Dim listRiepiloghiManuali As List(Of RiepilogoIvaManualeDettaglio) = New List(Of RiepilogoIvaManualeDettaglio)
                For Each riepilogoIva In riepiloghi
                    Dim codice As String
                    ' A summary with natura is keyed by its natura text. One without natura is
                    ' keyed by its rate converted with CStr. The per-line codes below are built
                    ' with the same rule, and the calculation pairs lines with summaries through
                    ' these codes.
                    If Not String.IsNullOrWhiteSpace(riepilogoIva.CodiceNatura) Then
                        codice = riepilogoIva.CodiceNatura
                    Else
                        codice = CStr(riepilogoIva.Aliquota)
                    End If
                    ' Each merged summary becomes one manual summary holding code, taxable amount,
                    ' rate and received tax, to be passed to the tax calculation later.
                    listRiepiloghiManuali.Add(New RiepilogoIvaManualeDettaglio(codice, riepilogoIva.Imponibile, riepilogoIva.Aliquota, riepilogoIva.Imposta))
                Next

                ' Compensation lines are added to .Dettagli while this loop runs over riepiloghi,
                ' not over .Dettagli, so adding them does not disturb the enumeration.
                For Each riepilogoIva In riepiloghi
                    ' This query is deferred, so every use re-reads .Dettagli as it is at that
                    ' moment. That includes any line added later in this loop once its rate and
                    ' natura are set.
                    Dim listDettagliImponibili As IEnumerable(Of DtoFatturaElettronica.DtoFatturaElettronicaDettaglio) = .Dettagli.Where(Function(f) f.IvaAliquota = riepilogoIva.Aliquota AndAlso f.IvaNatura = riepilogoIva.CodiceNatura)

                    'Vedo se ci sono differenze nelle imposte calcolate nei dettagli
                    Dim sommatoriaDettagliImponibili As Decimal = listDettagliImponibili.Sum(Function(g) g.PrezzoTotale)

                    ' When the lines of one rate/natura group do not add up to the received
                    ' summary, one extra line carries the difference. For example, a summary of
                    ' 100.00 at 22 against lines totalling 99.98 adds a line of 0.02. A summary
                    ' below the lines gives a negative line.
                    If sommatoriaDettagliImponibili <> riepilogoIva.Imponibile Then
                        Dim dtoCompensazione As New DtoFatturaElettronica.DtoFatturaElettronicaDettaglio
                        ' The line is added before its rate and natura are set. After they are
                        ' assigned, it becomes part of the deferred query for its own group, which
                        ' matters for the First and Any calls below.
                        .Dettagli.Add(dtoCompensazione)
                        With dtoCompensazione
                            .TipoDettaglio = DtoFatturaElettronica.DtoFatturaElettronicaDettaglio.EnTipoDettaglio.CompensazioneRiepilogoIva
                            ' Numbered after every existing line, pension fund lines included, so
                            ' compensation lines always come last.
                            .NumeroDettaglio = dto.Dettagli.Max(Function(f) f.NumeroDettaglio) + 1

                            .OrdineAcquistoNumero = String.Empty
                            .OrdineAcquistoData = Nothing
                            .OrdineAcquistoItem = String.Empty

                            .DdtNumero = String.Empty
                            .DdtData = Nothing

                            .CodiceArticoloFornitore = String.Empty
                            .CodiceArticoloCliente = String.Empty

                            .Descrizione = "COMPENSAZIONE RIEPILOGO IVA"
                            .UnitaMisura = String.Empty
                            .DataInizioPeriodo = Nothing
                            .DataFinePeriodo = Nothing

                            'Riferimenti per determinazione natura iva
                            .IvaAliquota = riepilogoIva.Aliquota
                            ' From this point the compensation line matches
                            ' listDettagliImponibili. If the group had no other lines, which
                            ' happens when a summary has no lines with its rate and natura, First
                            ' returns this line itself and copies its default Immediata and empty
                            ' reference.
                            .IvaNatura = riepilogoIva.CodiceNatura
                            ' Esigibilità and the legal reference are copied from the first line
                            ' of the same rate/natura group in list order.
                            .IvaEsigibilita = listDettagliImponibili.First.IvaEsigibilita
                            .IvaRiferimentoNormativo = listDettagliImponibili.First.IvaRiferimentoNormativo
                            ' True only when every other line in the group is subject to
                            ' withholding. With no other lines in the group, Any finds nothing, so
                            ' the result is True.
                            .SoggettoARitenuta = (Not listDettagliImponibili.Any(Function(f) f IsNot dtoCompensazione AndAlso Not f.SoggettoARitenuta))

                            ' The difference is summary minus lines, so adding this line makes the
                            ' group total equal the received Imponibile.
                            sommatoriaDettagliImponibili = riepilogoIva.Imponibile - sommatoriaDettagliImponibili
                            ' For example, a summary of 100.00 against lines of 99.98 gives 0.02,
                            ' stored as quantity 1, unit price 0.02 and total 0.02, since that
                            ' recomputation matches the rounded total.
                            .SetPrezziAndSconti(1, sommatoriaDettagliImponibili, 0, 0, 0, sommatoriaDettagliImponibili)
                        End With
                    End If
                Next

                'Calcolo imposte dei dettagli per allinearli al riepilogo iva ricevuto dalla p.a.
                Dim dettagliDiCalcolo = New List(Of CalcoloIvaHelper.DettaglioDocumento)
                ' One calculation entry is built per DTO line, in list order, with the line object
                ' as key, its rounded total as amount, and the same code rule used for the manual
                ' summaries.
                For Each dettaglio In .Dettagli
                    Dim natura As String = If(String.IsNullOrWhiteSpace(dettaglio.IvaNatura), CStr(dettaglio.IvaAliquota), dettaglio.IvaNatura)
                    dettagliDiCalcolo.Add(New CalcoloIvaHelper.DettaglioDocumento(dettaglio, dettaglio.PrezzoTotale, natura, dettaglio.IvaAliquota))
                Next
                ' Every line is passed in, including pension fund and compensation lines, together
                ' with the received summaries, so the per-line tax can be reconciled to the
                ' supplier's totals. Amounts use 2 decimals.
                Dim impostaDettagli = CalcoloIvaHelper.GetCalcoloImpostaDettagli(False, dettagliDiCalcolo, 2, listRiepiloghiManuali)

                'Assegnazione dell'imposta nei dettagli
                For Each dettaglio In .Dettagli
                    ' The result is indexed by the line object itself, so every entry in .Dettagli
                    ' has to be among those passed to the calculation above.
                    dettaglio.Imposta = impostaDettagli.Item(dettaglio)
                Next


                ' Always created, so callers get an empty list rather than Nothing when the
                ' invoice has no payment data.
                .DettagliPagamento = New List(Of DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento)

                ' When DatiPagamento is absent, no payment lines are produced. Each present block
                ' is expected to carry DettaglioPagamento, because SelectMany reads it directly.
                If rootInstance.FatturaElettronicaBody.First.DatiPagamento IsNot Nothing Then
                    ' Payment details from all DatiPagamento blocks are flattened into one list,
                    ' in XML order.
                    For Each pagamento In rootInstance.FatturaElettronicaBody.First.DatiPagamento.SelectMany(Function(f) f.DettaglioPagamento)
                        ' Each payment detail is added before it is filled, in the flattened XML
                        ' order.
                        Dim dettaglioPagamento As New DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento
                        .DettagliPagamento.Add(dettaglioPagamento)
                        With dettaglioPagamento
                            ' Only these modes are mapped. Any other mode becomes None, while its
                            ' amount and dates are still kept.
                            Select Case pagamento.ModalitaPagamento
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP01
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.Contanti
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP05
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.Bonifico
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP08
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.CartaDiPagamento
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP12
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.RicevutaBancaria
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP20
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.SepaDirectDebitCORE
                                Case ServiziFatturazioneElettronica1dot2dot3.ModalitaPagamentoType.MP21
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.SepaDirectDebitB2B
                                Case Else
                                    .Modalita = DtoFatturaElettronica.DtoFatturaElettronicaDettaglioPagamento.EnModalitaPagamento.None
                            End Select
                            ' ImportoPagamento is copied as is, with no rounding and no check
                            ' against the document total.
                            .Importo = pagamento.ImportoPagamento
                            ' A missing due date falls back to the document date.
                            .DataScadenza = If(pagamento.DataScadenzaPagamentoSpecified, pagamento.DataScadenzaPagamento, rootInstance.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento.Data)
                            ' Bank fields are optional in the XML. Each missing one becomes an
                            ' empty string, so callers test for empty rather than Nothing.
                            .IstitutoFinanziario = If(pagamento.IstitutoFinanziario, String.Empty)
                            .Iban = If(pagamento.IBAN, String.Empty)
                            .Cab = If(pagamento.CAB, String.Empty)
                            .Abi = If(pagamento.ABI, String.Empty)
                            .Bic = If(pagamento.BIC, String.Empty)
                        End With
                    Next
                End If


            End With


            ' The returned DTO has lines in this order: file lines, pension fund lines, then
            ' compensation lines. Each line's Imposta is set by the reconciliation step.
            Return dto
        End Function

        ''' <summary>
        ''' Turns XmlSerializer's value/Specified pair into a nullable date. An absent element gives
        ''' Nothing instead of the default Date value.
        ''' </summary>
        Private Shared Function GetDateIfSpecified(isSpecified As Boolean, data As Date) As Date?
            ' Relies on the serializer's pattern of a value field plus a Specified flag. When the
            ' flag is False, the date field holds its default, which is discarded here.
            If isSpecified Then
                Return data
            Else
                Return Nothing
            End If
        End Function

#Region "DTO"

        ''' <summary>
        ''' Summary data returned by LeggiDatiFatturaElettronicaDaXml. The totals below are derived
        ''' from DettagliIva, not read from the file.
        ''' </summary>
        Public Class DatiFatturaElettronica
            Public Property CodiceDestinatario As String = String.Empty
            Public Property CodicePaesePartitaIVA As String = String.Empty
            Public Property PartitaIVA As String = String.Empty
            Public Property CodiceFiscale As String = String.Empty
            Public Property RagioneSociale As String = String.Empty
            Public Property CodicePaesePartitaIvaCessionarioCommittente As String = String.Empty
            Public Property PartitaIVACessionarioCommittente As String = String.Empty
            Public Property CodiceFiscaleCessionarioCommittente As String = String.Empty
            Public Property RagioneSocialeCessionarioCommittente As String = String.Empty

            Public Property TipoDocumento As String = String.Empty
            Public Property IsNotaCredito As Boolean = False
            Public Property DataDocumento As Date
            Public Property NumeroDocumento As String = String.Empty
            Public Property ImportoTotaleDocumento As Decimal
            Public Property IsPA As Boolean
            Public Property Autofattura As Boolean = False

            ''' <summary>
            ''' Starts as an empty list, so the derived totals below are 0 when no VAT rows are
            ''' added.
            ''' </summary>
            Public Property DettagliIva As IList(Of DettaglioIva) = New List(Of DettaglioIva)

            Public ReadOnly Property ImponibileImportoTotale As Decimal
                Get
                    ' Sums over DettagliIva on every read. Nothing is cached, so changes to the
                    ' list show up at once.
                    Return Me.DettagliIva.Sum(Function(f) f.Imponibile)
                End Get
            End Property

            Public ReadOnly Property ImpostaTotale As Decimal
                Get
                    Return Me.DettagliIva.Sum(Function(f) f.Imposta)
                End Get
            End Property

            ''' <summary>
            ''' Taxable plus tax across all VAT rows. For example, rows of 100 + 22 and 50 + 0 give
            ''' 172.
            ''' </summary>
            Public ReadOnly Property ImportoTotaleDaDettagliIva As Decimal
                Get
                    Return Me.ImponibileImportoTotale + Me.ImpostaTotale
                End Get
            End Property

            ''' <summary>
            ''' One VAT row of the summary. Natura defaults to an empty string, and the amounts
            ''' default to 0.
            ''' </summary>
            Public Class DettaglioIva
                Public Property Natura As String = String.Empty
                Public Property Imponibile As Decimal
                Public Property Imposta As Decimal
            End Class
        End Class

        ''' <summary>
        ''' Key and accumulator for merging received summary rows by rate and natura code.
        ''' </summary>
        Private Class DettaglioRiepilogoIva
            ''' <summary>
            ''' Aliquota and CodiceNatura together form the key. The merge loop compares both, and
            ''' CodiceNatura is the natura enum name, or an empty string when absent.
            ''' </summary>
            Public Property Aliquota As Decimal
            Public Property CodiceNatura As String = String.Empty

            Public Property Imponibile As Decimal
            Public Property Imposta As Decimal
        End Class

        ''' <summary>
        ''' Flat result of LeggiDatiFatturaElettronica. Every string defaults to empty and every
        ''' nested object and list is pre-created, so a reader of this class sees empty values
        ''' instead of Nothing for anything not filled.
        ''' </summary>
        Public Class DtoFatturaElettronica
            Public Property TipoDocumentoFatturaPA As String = String.Empty
            Public Property Numero As String = String.Empty
            Public Property Data As Date

            Public Property Causali As IList(Of String) = New List(Of String)
            Public Property IsNotaCredito As Boolean = False
            Public Property HasRitenuta As Boolean = False
            ''' <summary>
            ''' Stays 0 when the file has no stamp data. It is 2 when stamp data is present without
            ''' an amount.
            ''' </summary>
            Public Property ImportoBollo As Decimal

            Public Property FornitoreDenominazione As String = String.Empty
            Public Property FornitoreNome As String = String.Empty
            Public Property FornitoreCognome As String = String.Empty
            ''' <summary>
            ''' Each address and representative property is created with the DTO, so IsEmpty can be
            ''' called without a Nothing check.
            ''' </summary>
            Public Property FornitoreSedeLegale As New DtoFatturaElettronicaIndirizzo
            Public Property FornitoreStabileOrganizzazione As New DtoFatturaElettronicaIndirizzo
            Public Property FornitoreRappresentanteFiscale As New DtoFatturaElettronicaRappresentanteFiscale
            Public Property FornitoreCodiceIsoNazionePartitaIva As String = String.Empty
            Public Property FornitorePartitaIva As String = String.Empty
            Public Property FornitoreCodiceFiscale As String = String.Empty
            Public Property FornitoreRegimeFiscale As String = String.Empty
            Public Property FornitoreTelefono As String = String.Empty
            Public Property FornitoreFax As String = String.Empty
            Public Property FornitoreEmail As String = String.Empty

            Public Property ClienteDenominazione As String = String.Empty
            Public Property ClienteNome As String = String.Empty
            Public Property ClienteCognome As String = String.Empty
            Public Property ClienteSedeLegale As New DtoFatturaElettronicaIndirizzo
            Public Property ClienteStabileOrganizzazione As New DtoFatturaElettronicaIndirizzo
            Public Property ClienteRappresentanteFiscale As New DtoFatturaElettronicaRappresentanteFiscale
            Public Property ClienteCodiceIsoNazionePartitaIva As String = String.Empty
            Public Property ClientePartitaIva As String = String.Empty
            Public Property ClienteCodiceFiscale As String = String.Empty

            ''' <summary>
            ''' LeggiDatiFatturaElettronica replaces both lists with new ones. The initialisers
            ''' matter only for DTOs built elsewhere.
            ''' </summary>
            Public Property Dettagli As IList(Of DtoFatturaElettronicaDettaglio) = New List(Of DtoFatturaElettronicaDettaglio)
            Public Property DettagliPagamento As IList(Of DtoFatturaElettronicaDettaglioPagamento) = New List(Of DtoFatturaElettronicaDettaglioPagamento)


            ''' <summary>
            ''' Postal address used for registered office and permanent establishment of both
            ''' parties. Empty strings mean absent.
            ''' </summary>
            Public Class DtoFatturaElettronicaIndirizzo
                Public Property Indirizzo As String = String.Empty
                Public Property NumeroCivico As String = String.Empty
                Public Property CAP As String = String.Empty
                Public Property Comune As String = String.Empty
                Public Property Provincia As String = String.Empty
                Public Property CodiceIsoNazione As String = String.Empty

                ''' <summary>
                ''' True only when every address field is empty or whitespace. This is how an
                ''' address absent from the XML is detected.
                ''' </summary>
                Public ReadOnly Property IsEmpty As Boolean
                    Get
                        ' Whitespace-only values count as empty, so an address holding only spaces
                        ' is treated as absent.
                        Return String.IsNullOrWhiteSpace(Indirizzo) AndAlso
                                String.IsNullOrWhiteSpace(NumeroCivico) AndAlso
                                String.IsNullOrWhiteSpace(CAP) AndAlso
                                String.IsNullOrWhiteSpace(Comune) AndAlso
                                String.IsNullOrWhiteSpace(Provincia) AndAlso
                                String.IsNullOrWhiteSpace(CodiceIsoNazione)
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Fiscal representative of either party. Only one of Denominazione or Nome/Cognome is
            ''' normally filled, according to the XML choice.
            ''' </summary>
            Public Class DtoFatturaElettronicaRappresentanteFiscale
                Public Property Denominazione As String = String.Empty
                Public Property Nome As String = String.Empty
                Public Property Cognome As String = String.Empty
                Public Property CodiceIsoNazionePartitaIva As String = String.Empty
                Public Property PartitaIva As String = String.Empty

                ''' <summary>
                ''' True only when every field is empty or whitespace, meaning no fiscal
                ''' representative was in the XML.
                ''' </summary>
                Public ReadOnly Property IsEmpty As Boolean
                    Get
                        ' All five fields must be empty or whitespace. A single filled field makes
                        ' the representative count as present.
                        Return String.IsNullOrWhiteSpace(Denominazione) AndAlso String.IsNullOrWhiteSpace(Nome) AndAlso String.IsNullOrWhiteSpace(Cognome) AndAlso String.IsNullOrWhiteSpace(CodiceIsoNazionePartitaIva) AndAlso String.IsNullOrWhiteSpace(PartitaIva)
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' One line of the mapped invoice. Price fields are readable only through properties
            ''' and are set together through SetPrezziAndSconti, which keeps quantity, unit price,
            ''' discounts and total consistent.
            ''' </summary>
            Public Class DtoFatturaElettronicaDettaglio
                Public Enum EnIvaEsigibilita
                    Immediata = 0
                    Differita = 1
                    ScissioneDeiPagamenti = 2
                End Enum

                ''' <summary>
                ''' Tells apart lines read from the file, lines built from pension fund data, and
                ''' lines added to match the received VAT summary.
                ''' </summary>
                Public Enum EnTipoDettaglio
                    BeniOServizi = 0
                    ''' <summary>
                    ''' The values are set explicitly. No member uses 1, so a conversion from 1
                    ''' gives a value that is not declared.
                    ''' </summary>
                    CassaPrevidenziale = 2
                    CompensazioneRiepilogoIva = 3
                End Enum

                Public Property TipoDettaglio As EnTipoDettaglio = EnTipoDettaglio.BeniOServizi
                ''' <summary>
                ''' For file lines this is the file's NumeroLinea. Fund and compensation lines get
                ''' one more than the highest number present when they are added.
                ''' </summary>
                Public Property NumeroDettaglio As Integer

                ''' <summary>
                ''' Nullable so that an absent order date is Nothing rather than the default Date.
                ''' </summary>
                Public Property OrdineAcquistoData As Date?
                Public Property OrdineAcquistoNumero As String = String.Empty
                Public Property OrdineAcquistoItem As String = String.Empty

                Public Property DdtNumero As String = String.Empty
                Public Property DdtData As Date?

                Public Property CodiceArticoloFornitore As String = String.Empty
                Public Property CodiceArticoloCliente As String = String.Empty

                Public Property Descrizione As String = String.Empty

                Public Property UnitaMisura As String = String.Empty

                Public Property DataInizioPeriodo As Date?
                Public Property DataFinePeriodo As Date?

                ''' <summary>
                ''' Rate as read from the file, with no rescaling. Paired with IvaNatura, it picks
                ''' the summary group the line belongs to.
                ''' </summary>
                Public Property IvaAliquota As Decimal
                Public Property IvaNatura As String = String.Empty
                Public Property IvaEsigibilita As EnIvaEsigibilita = EnIvaEsigibilita.Immediata
                Public Property IvaRiferimentoNormativo As String = String.Empty

                Public Property SoggettoARitenuta As Boolean = False

                Public Property CodiceContropartita As String = String.Empty
                Public Property CodiceCentroDiCosto As String = String.Empty

                ''' <summary>
                ''' Read-only from outside. The only writer of this and the following price fields
                ''' in the code shown is SetPrezziAndSconti.
                ''' </summary>
                Public ReadOnly Property Quantita As Decimal
                    Get
                        Return _Quantita
                    End Get
                End Property

                Public ReadOnly Property PrezzoUnitario As Decimal
                    Get
                        Return _PrezzoUnitario
                    End Get
                End Property

                Public ReadOnly Property ScontoMaggiorazionePercentuale1 As Decimal
                    Get
                        Return _ScontoMaggiorazionePercentuale1
                    End Get
                End Property

                Public ReadOnly Property ScontoMaggiorazionePercentuale2 As Decimal
                    Get
                        Return _ScontoMaggiorazionePercentuale2
                    End Get
                End Property

                Public ReadOnly Property ScontoMaggiorazionePercentuale3 As Decimal
                    Get
                        Return _ScontoMaggiorazionePercentuale3
                    End Get
                End Property

                Public ReadOnly Property PrezzoTotale As Decimal
                    Get
                        Return _PrezzoTotale
                    End Get
                End Property

                ''' <summary>
                ''' Backing fields written only by SetPrezziAndSconti, all in one call, so they
                ''' never mix values from different calls.
                ''' </summary>
                Private _Quantita As Decimal
                Private _PrezzoUnitario As Decimal
                Private _ScontoMaggiorazionePercentuale1 As Decimal
                Private _ScontoMaggiorazionePercentuale2 As Decimal
                Private _ScontoMaggiorazionePercentuale3 As Decimal
                Private _PrezzoTotale As Decimal

                ''' <summary>
                ''' Keeps the supplied unit price and discounts only when recomputing them gives
                ''' exactly the rounded total. Otherwise the total wins: the unit price becomes
                ''' total / quantity and all three discounts become 0. For example, quantity 3 with
                ''' a total of 10.00 that does not match gives a unit price of
                ''' 3.3333333333333333333333333333. A quantity of 0 gives a unit price of 0.
                ''' </summary>
                Public Sub SetPrezziAndSconti(quantita As Decimal,
                                              prezzoUnitario As Decimal,
                                              sconto1 As Decimal,
                                              sconto2 As Decimal,
                                              sconto3 As Decimal,
                                              prezzoTotale As Decimal)

                    ' PrezzoTotale is always stored rounded to NUMERO_DECIMALI_IMPORTO decimals,
                    ' whichever branch is taken below.
                    Dim prezzoTotaleArrotondato As Decimal = NumeriHelper.Arrotonda(prezzoTotale, NUMERO_DECIMALI_IMPORTO)
                    ' The recomputation uses the same decimal count as the rounded total, so both
                    ' sides are compared at 2 decimals. For example, if the helper returns 18.00
                    ' for quantity 2, unit price 10.00 and a 10 discount, a total of 18.00 keeps
                    ' those inputs.
                    Dim prezzoCalcolato As Decimal = PrezziHelper.CalcolaPrezzoScontato(quantita, prezzoUnitario, sconto1, sconto2, sconto3, NUMERO_DECIMALI_IMPORTO, True)

                    ' An exact Decimal comparison, so a difference of 0.01 is enough to discard
                    ' the supplied unit price and discounts.
                    If prezzoCalcolato = prezzoTotaleArrotondato Then
                        _PrezzoUnitario = prezzoUnitario
                        _ScontoMaggiorazionePercentuale1 = sconto1
                        _ScontoMaggiorazionePercentuale2 = sconto2
                        _ScontoMaggiorazionePercentuale3 = sconto3
                    Else
                        If quantita <> 0 Then
                            ' Decimal division keeps full precision, so the unit price is not
                            ' rounded. For example, 10.00 over 3 gives
                            ' 3.3333333333333333333333333333, while 10.00 over 4 gives 2.5.
                            _PrezzoUnitario = prezzoTotaleArrotondato / quantita
                        Else
                            _PrezzoUnitario = 0
                        End If
                        _ScontoMaggiorazionePercentuale1 = 0
                        _ScontoMaggiorazionePercentuale2 = 0
                        _ScontoMaggiorazionePercentuale3 = 0
                    End If

                    ' Quantity is stored as given in both branches, including 0. With quantity 0
                    ' and a mismatching total, the line keeps its total with a unit price of 0.
                    _Quantita = quantita
                    _PrezzoTotale = prezzoTotaleArrotondato
                End Sub

                ''' <summary>
                ''' Filled after all lines exist, from the reconciliation against the received
                ''' summaries. It is not derived from PrezzoTotale and IvaAliquota inside this
                ''' class.
                ''' </summary>
                Public Property Imposta As Decimal
            End Class

            ''' <summary>
            ''' One scheduled payment. Amount, due date and bank details are copied from a single
            ''' DettaglioPagamento.
            ''' </summary>
            Public Class DtoFatturaElettronicaDettaglioPagamento
                ''' <summary>
                ''' Each value is the number of the matching MP code, for example MP05 is 5.
                ''' Unmapped codes use None.
                ''' </summary>
                Public Enum EnModalitaPagamento
                    None = 0
                    Contanti = 1
                    Bonifico = 5
                    CartaDiPagamento = 8
                    RicevutaBancaria = 12
                    SepaDirectDebitCORE = 20
                    SepaDirectDebitB2B = 21
                End Enum

                ''' <summary>
                ''' None both for a missing mapping and for the default of a new instance, so None
                ''' alone does not show whether a payment mode was present in the XML.
                ''' </summary>
                Public Property Modalita As EnModalitaPagamento = EnModalitaPagamento.None
                Public Property Importo As Decimal
                ''' <summary>
                ''' Nullable, but LeggiDatiFatturaElettronica always sets it, falling back to the
                ''' document date when the due date is absent.
                ''' </summary>
                Public Property DataScadenza As Date?
                Public Property IstitutoFinanziario As String = String.Empty
                Public Property Iban As String = String.Empty
                Public Property Cab As String = String.Empty
                Public Property Abi As String = String.Empty
                Public Property Bic As String = String.Empty
            End Class


        End Class

#End Region

#Region "Fatture ricevute dalla P.A."

        ''' <summary>
        ''' Immutable holder for an intent declaration's receipt data. All values are set once by
        ''' the constructor, and the class exposes only read-only properties.
        ''' </summary>
        Public Class DichiarazioneIntentoClass
            ''' <summary>
            ''' Values are stored exactly as passed, with no trimming or validation. The
            ''' auto-property backing fields are assigned directly because the properties have no
            ''' setter.
            ''' </summary>
            Public Sub New(protocolloRicezioneAdE As String, progressivoRicezioneAdE As String, dataRicezioneAdE As Date)
                _ProtocolloRicezioneAdE = protocolloRicezioneAdE
                _ProgressivoRicezioneAdE = progressivoRicezioneAdE
                _DataRicezioneAdE = dataRicezioneAdE
            End Sub

            Public ReadOnly Property ProtocolloRicezioneAdE As String
            Public ReadOnly Property ProgressivoRicezioneAdE As String
            Public ReadOnly Property DataRicezioneAdE As Date


            ''' <summary>
            ''' Joins protocol and sequence number with a hyphen. For example, "123" and "000001"
            ''' give "123-000001".
            ''' </summary>
            Public ReadOnly Property ProtocolloFormattatoRicezioneAdE As String
                Get
                    ' VB's & operator treats Nothing as an empty string, so a missing sequence
                    ' number gives "123-" rather than an exception.
                    Return Me.ProtocolloRicezioneAdE & "-" & Me.ProgressivoRicezioneAdE
                End Get
            End Property
        End Class


#End Region

    End Class

End Namespace
