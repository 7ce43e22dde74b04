' Splits the amount of each document row across its competence period at a cutoff date, then turns
' the resulting accrual and deferral portions into provisional journal entries for closing or
' opening. GetProspetto fills the schedule rows, and the caller passes the chosen rows to one of
' the two GeneraPrimaNotaProvvisoria entry points. Those delegate to the nested
' PrimaNotaProvvisoria.Genera, which validates projects, groups and chunks the rows, and has
' _Genera build one journal entry per chunk. It then adds all entries as a single journal voucher
' loaded from a temporary XML file. GetObjSegni and GetAttivoPassivo are shared by both stages to
' decide each row's sign and side.
Imports VELLANIA.Common
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common

Public Class ServiziRateiRisconti

    ''' <summary>
    ''' Side given to a row by GetAttivoPassivo. It picks which configured account receives the
    ''' counter-line and, when distinct registrations are enabled, which group the row joins.
    ''' </summary>
    Private Enum EnAttivoPassivo
        Attivo
        Passivo
    End Enum

    ''' <summary>
    ''' Loads the schedule rows from the data layer and fills, per row, the day split and the two
    ''' amounts either side of dataCompetenza. Valore1 covers the days up to and including the
    ''' cutoff, and Valore2 the rest. Rows whose relevant amount (see GetImporto) is zero are
    ''' filtered out.
    ''' </summary>
    Public Shared Function GetProspetto(dataCompetenza As Date, q As DtoProspettoRateoQuery) As IEnumerable(Of DtoProspettoRateo)
        Dim id = 0
        ' The callback handed to the data layer removes pending timer messages from the SAP
        ' Business One UI application. When it runs is decided by the data layer.
        Dim prospetto = DAL.DocumentoDM.RateiRisconti.GetProspetto(q, Sub() AddOn.sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True))
        For Each d In prospetto
            ' IdDto numbers rows from 1 in the order the data layer returns them.
            id += 1
            d.IdDto = id
            ' Inclusive day count: a period starting and ending on the same day gives 1, so zero
            ' or less means the end precedes the start.
            d.GiorniTotali = (d.DataFineCompetenza - d.DataInizioCompetenza).Days + 1
            If d.GiorniTotali <= 0 Then
                Throw New ApplicationException($"La data fine competenza ({d.DataFineCompetenza.ToShortDateString()}) è minore della data di inizio ({d.DataInizioCompetenza.ToShortDateString()}), Riferimenti:
                                                 tipo documento:  {d.TipoDoc}, numero doc.: {d.NumeroDoc}, numero transazione: {d.NumeroTransazione}, descrizione: {d.DescrizioneArticoloConto}")
            Else
                d.ImportoGiornaliero = d.ImportoRiga / d.GiorniTotali
                ' Example: a 30-day period with ImportoRiga 100 and the cutoff on its 10th day
                ' gives Giorni1 = 10 and Giorni2 = 20. The daily amount is 3.333…, so with two
                ' decimals Valore1 = 33.33 and Valore2 = 66.67.
                Select Case dataCompetenza
                    Case d.DataInizioCompetenza To d.DataFineCompetenza
                        d.Giorni1 = (dataCompetenza - d.DataInizioCompetenza).Days + 1
                        d.Giorni2 = (d.DataFineCompetenza - dataCompetenza).Days
                    ' A cutoff before the start and a cutoff after the end are treated alike. A
                    ' rateo puts the whole period in Giorni1, and a risconto puts it all in
                    ' Giorni2. Other types leave both day counts unassigned.
                    Case Else
                        Select Case d.Tipo
                            Case DtoProspettoRateo.EnTipoRettifica.RateoAttivo
                                d.Giorni1 = d.GiorniTotali
                                d.Giorni2 = 0
                            Case DtoProspettoRateo.EnTipoRettifica.RisconotoAttivo
                                d.Giorni1 = 0
                                d.Giorni2 = d.GiorniTotali
                        End Select
                End Select
                d.Valore1 = Math.Round(d.Giorni1 * d.ImportoGiornaliero, Context.B1Params.DecimaliImporti)
                ' Valore2 is taken as the remainder rather than computed from its own days, so
                ' Valore1 + Valore2 always equals ImportoRiga and rounding differences land in
                ' Valore2.
                d.Valore2 = Math.Round(d.ImportoRiga - d.Valore1, Context.B1Params.DecimaliImporti)
            End If
        Next
        ' The filter is deferred, so it runs each time the result is enumerated. GetImporto throws
        ' for any type other than the two handled ones.
        Return prospetto.Where(Function(d) GetImporto(d) <> 0)
    End Function


    ''' <summary>
    ''' Returns the portion booked for the row: Valore1, the part up to the cutoff, for a
    ''' RateoAttivo, and Valore2, the part after it, for a RisconotoAttivo. Any other type raises an
    ''' ApplicationException.
    ''' </summary>
    Private Shared Function GetImporto(dto As DtoProspettoRateo) As Decimal
        Select Case dto.Tipo
            Case DtoProspettoRateo.EnTipoRettifica.RateoAttivo
                Return dto.Valore1
            Case DtoProspettoRateo.EnTipoRettifica.RisconotoAttivo
                Return dto.Valore2
            Case Else
                Throw New ApplicationException()
        End Select
    End Function

    ''' <summary>
    ''' Builds the closing entries: each line's debit and credit are taken as computed by _Genera,
    ''' without the extra swap applied for opening.
    ''' </summary>
    Public Shared Sub GeneraPrimaNotaProvvisoriaChiusura(data As Date,
                                                         serie As Integer,
                                                         contoRiscontoAttivo As String,
                                                         contoRiscontoPassivo As String,
                                                         documenti As IEnumerable(Of DtoProspettoRateo),
                                                         patternOsservazioni As String,
                                                         applicaOsservazioniPrimaNota As Boolean)
        PrimaNotaProvvisoria.Genera(data, serie, contoRiscontoAttivo, contoRiscontoPassivo, documenti, PrimaNotaProvvisoria.EnTipoPrimaNota.Chiusura, patternOsservazioni, applicaOsservazioniPrimaNota)
    End Sub

    ''' <summary>
    ''' Builds the opening entries from the same rows. _Genera swaps debit and credit on every pair
    ''' for this type, so opening reverses what closing posted.
    ''' </summary>
    Public Shared Sub GeneraPrimaNotaProvvisoriaApertura(data As Date,
                                                         serie As Integer,
                                                         contoRiscontoAttivo As String,
                                                         contoRiscontoPassivo As String,
                                                         documenti As IEnumerable(Of DtoProspettoRateo),
                                                         patternOsservazioni As String,
                                                         applicaOsservazioniPrimaNota As Boolean)
        PrimaNotaProvvisoria.Genera(data, serie, contoRiscontoAttivo, contoRiscontoPassivo, documenti, PrimaNotaProvvisoria.EnTipoPrimaNota.Apertura, patternOsservazioni, applicaOsservazioniPrimaNota)
    End Sub

    ''' <summary>
    ''' Groups the journal-voucher building steps. Genera is its only entry point used from outside,
    ''' and everything else here serves _Genera.
    ''' </summary>
    Private Class PrimaNotaProvvisoria

        Public Enum EnTipoPrimaNota
            Chiusura
            Apertura
        End Enum

        ''' <summary>
        ''' Uses CodiceBP when present. Otherwise it uses ShortName, but only when ShortName differs
        ''' from CodiceArticoloConto, and an empty string when they match.
        ''' </summary>
        Private Shared Function GetCodiceBP(dto As DtoProspettoRateo) As String
            Return If(String.IsNullOrWhiteSpace(dto.CodiceBP),
                      If(dto.CodiceArticoloConto <> dto.ShortName, dto.ShortName, ""),
                      dto.CodiceBP)
        End Function


        ''' <summary>
        ''' Validates the rows, groups and chunks them into journal entries, and adds them through
        ''' the DI API as one journal voucher. Nothing is posted if validation fails or if the Add
        ''' call returns an error.
        ''' </summary>
        Public Shared Sub Genera(data As Date,
                                 serie As Integer,
                                 contoAttivo As String,
                                 contoPassivo As String,
                                 documenti As IEnumerable(Of DtoProspettoRateo),
                                 tipo As EnTipoPrimaNota,
                                 patternOsservazioni As String,
                                 applicaOsservazioniPrimaNota As Boolean)

            Dim errMsg = ""
            ' Validation runs before any grouping, so an inactive or out-of-date project blocks
            ' the whole voucher, not just its rows.
            If Not ValidaGenera(documenti, data, errMsg) Then
                Throw New ValidationException(errMsg)
            End If

            Dim count As Integer
            Dim suffissoMemoAggiuntivo As String

            Dim divisori = New List(Of IEnumerable(Of DtoProspettoRateo))

            ' In split mode, GetAttivoPassivo is evaluated for every row. It throws for
            ' unsupported object types or accounts of type Altro, and it can do so here, before
            ' any entry is built.
            If RingParams.RateiRisconti.CreaRegistrazioniDistinteAttiviPassivi Then
                divisori.Add(documenti.Where(Function(d) GetAttivoPassivo(d) = EnAttivoPassivo.Attivo))
                divisori.Add(documenti.Where(Function(d) GetAttivoPassivo(d) = EnAttivoPassivo.Passivo))
                suffissoMemoAggiuntivo = "attività"
            Else
                divisori.Add(documenti)
                suffissoMemoAggiuntivo = ""
            End If

            Dim m = New JournalVouchersStructure
            Dim jov = New JournalVouchersStructure.JournalVoucher
            m.JournalVouchers.Add(jov)

            For Each divisore In divisori
                ' The memo suffix is recomputed per group from its position, so the values
                ' assigned above only matter for the group count. An empty group produces no
                ' entry, and its page count starts at 1 like any other.
                Select Case divisori.Count
                    Case 1
                        suffissoMemoAggiuntivo = ""
                    Case 2
                        Select Case divisori.IndexOf(divisore)
                            Case 0
                                suffissoMemoAggiuntivo = "attività"
                            Case 1
                                suffissoMemoAggiuntivo = "passività"
                        End Select
                End Select
                ' The setting is an integer used as a flag: any nonzero value turns chunking on.
                ' Each row yields two journal lines, so the row limit is half the line limit, at
                ' least 1. Example: a limit of 50 gives 25 rows per entry, so 60 rows become
                ' entries of 25, 25 and 10, memo pages 1 to 3.
                If RingParams.RateiRisconti.NumeroMassimoLineePrimaNota Then
                    count = Math.Max(1, RingParams.RateiRisconti.NumeroMassimoLineePrimaNota \ 2)
                Else
                    count = divisore.Count
                End If
                Dim pag = 1
                ' When chunking is off, count is the group size, so the group becomes one chunk.
                ' An empty group gives count 0, but Split yields nothing for it.
                For Each sottoDivisore In Split(divisore, count)
                    _Genera(jov, data, serie, contoAttivo, contoPassivo, sottoDivisore, tipo, patternOsservazioni, applicaOsservazioniPrimaNota, suffissoMemoAggiuntivo & " " & pag)
                    pag += 1
                Next
            Next

            ' Every entry from every group and chunk sits in the single JournalVoucher, so one Add
            ' call posts them together.
            Dim joXml = m.SerializeAsXml
            Dim tempFilename As String = AppFX.Utils.FileSystemUtils.CreaNomeFilePerCartellaTemporanea("xml")
            IO.File.WriteAllText(tempFilename, joXml)
            ' Set before loading so the DI API reads the file in export/import mode. The setting
            ' remains on the Company object afterwards.
            Company.XmlExportType = SAPbobsCOM.BoXmlExportTypes.xet_ExportImportMode
            ' Creazione doc finale
            Dim nuovoDoc As SAPbobsCOM.JournalVouchers = Nothing
            Try
                nuovoDoc = Company.GetBusinessObjectFromXML(tempFilename, 0)
                Dim retriveErr = nuovoDoc.Add
                ' A nonzero return from Add is turned into an exception carrying the company's
                ' last error code and description.
                If retriveErr <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
            Finally
                ' The COM object is released and the temporary XML file deleted whether loading or
                ' adding succeeded or failed.
                AppFX.Utils.ComUtils.Release(nuovoDoc)
                IO.File.Delete(tempFilename)
            End Try

        End Sub

        ''' <summary>
        ''' Builds one journal entry for a nonempty chunk and appends it to jov. Each row with a
        ''' nonzero amount produces a balanced pair of lines: one on the row's own account and one
        ''' on the configured counter account, with debit and credit exchanged.
        ''' </summary>
        Private Shared Sub _Genera(ByRef jov As JournalVouchersStructure.JournalVoucher,
                                   data As Date,
                                   serie As Integer,
                                   contoAttivo As String,
                                   contoPassivo As String,
                                   documenti As IEnumerable(Of DtoProspettoRateo),
                                   tipo As EnTipoPrimaNota,
                                   patternOsservazioni As String,
                                   applicaOsservazioniPrimaNota As Boolean,
                                   memoAggiuntivo As String)

            Dim pnLine = New JournalVouchersStructure.JournalEntryLine
            Dim pnHead = New JournalVouchersStructure.JournalEntry

            pnHead.ReferenceDate = data
            pnHead.DueDate = data
            pnHead.TaxDate = data
            pnHead.VatDate = data
            pnHead.Series = serie
            ' The memo and the header type tag both come from the first row, so the whole chunk is
            ' labelled with that row's type.
            pnHead.Memo = String.Format("{0} {1} {2}", documenti.First.Tipo.ToString, tipo.ToString, memoAggiuntivo)

            ' The tag is "RA" for a rateo, "RI" for a risconto, and stays "NN" for any other type.
            Dim tipoRiga = "NN"
            Select Case documenti.First().Tipo
                Case DtoProspettoRateo.EnTipoRettifica.RateoAttivo
                    tipoRiga = "RA"
                Case DtoProspettoRateo.EnTipoRettifica.RisconotoAttivo
                    tipoRiga = "RI"
            End Select
            pnHead.UserFields.SetValue("U_RING_RR_TipoRett", tipoRiga)

            Dim Val As Decimal, CreBet As Decimal, DebBet As Decimal
            Dim Account, AcctCr, AcctDb As String

            For Each d In documenti
                ' Rows whose amount is zero add no lines. A chunk containing only such rows still
                ' adds an entry header with no lines.
                Val = GetImporto(d)
                If Val <> 0 Then

                    AcctDb = contoAttivo
                    AcctCr = contoPassivo

                    Dim objTypeSegni = GetObjSegni(d)

                    ' Attivo sends the counter-line to contoAttivo and Passivo sends it to
                    ' contoPassivo.
                    Select Case GetAttivoPassivo(objTypeSegni, d.Conto, d.TipoConto, d.Tipo)
                        Case EnAttivoPassivo.Attivo
                            Account = AcctDb
                        Case EnAttivoPassivo.Passivo
                            Account = AcctCr
                        Case Else
                            Account = ""
                    End Select

                    ' Base sign of the row's own line before the swaps below. Sales invoices and
                    ' purchase credit notes start on the debit side, while sales credit notes and
                    ' purchase invoices start on the credit side. For the listed delivery, return
                    ' and order types, GetAttivoPassivo has already thrown above.
                    Select Case objTypeSegni
                        Case SAPbobsCOM.BoObjectTypes.oInvoices, SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
                            CreBet = 0
                            DebBet = Val
                        Case SAPbobsCOM.BoObjectTypes.oCreditNotes, SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
                            CreBet = Val
                            DebBet = 0
                        Case SAPbobsCOM.BoObjectTypes.oJournalEntries
                            ' For a source journal entry the line goes on the opposite side to the
                            ' original: a credit ("A") becomes a debit, and a debit ("D") becomes
                            ' a credit.
                            Select Case d.DareAvere
                                Case "A"
                                    CreBet = 0
                                    DebBet = Val
                                Case "D"
                                    CreBet = Val
                                    DebBet = 0
                            End Select
                        Case SAPbobsCOM.BoObjectTypes.oDeliveryNotes
                        Case SAPbobsCOM.BoObjectTypes.oReturns
                        Case SAPbobsCOM.BoObjectTypes.oOrders
                    End Select

                    ' The three swaps each flip the sides, so two of them cancel out. Example: a
                    ' risconto from a sales invoice at closing debits d.Conto and credits
                    ' contoPassivo. The same row at opening credits d.Conto and debits
                    ' contoPassivo.
                    If d.Tipo = DtoProspettoRateo.EnTipoRettifica.RateoAttivo Then
                        Swap(CreBet, DebBet)
                    End If
                    If tipo = EnTipoPrimaNota.Apertura Then
                        Swap(CreBet, DebBet)
                    End If
                    ' A cancelled document ("C") flips sides, except for source journal entries,
                    ' whose sign already comes from DareAvere.
                    If (d.Canceled = "C") AndAlso (objTypeSegni <> SAPbobsCOM.BoObjectTypes.oJournalEntries) Then
                        Swap(CreBet, DebBet)
                    End If

                    pnLine = New JournalVouchersStructure.JournalEntryLine
                    pnLine.AccountCode = d.Conto
                    pnLine.Credit = CreBet
                    pnLine.Debit = DebBet
                    ' Line memos are cut to 254 characters. Only the row's own line gets a memo.
                    pnLine.LineMemo = GetOsservazioni(patternOsservazioni, applicaOsservazioniPrimaNota, d, 254)

                    If d.Tipo = DtoProspettoRateo.EnTipoRettifica.RisconotoAttivo AndAlso tipo = EnTipoPrimaNota.Apertura Then
                        pnLine.UserFields.SetValue("U_BRABENEX_Rateo", "Y") ' forzatura perche altrimenti la query successiva non ritorna documenti ad apertura
                        ' The start date is the later of the registration date and the competence
                        ' start, so the carried-over period never begins before the opening entry.
                        pnLine.UserFields.SetValue("U_BRABENEX_RatDataIni", {data, d.DataInizioCompetenza}.Max)
                        pnLine.UserFields.SetValue("U_BRABENEX_RatDataFin", d.DataFineCompetenza)
                    End If

                    pnLine.ProjectCode = d.CodiceProgetto
                    pnLine.Reference1 = GetCodiceBP(d)
                    pnLine.CostingCode = d.CodiceRegolaDistribuzione
                    pnLine.CostingCode2 = d.CodiceRegolaDistribuzione2
                    pnLine.CostingCode3 = d.CodiceRegolaDistribuzione3
                    pnLine.CostingCode4 = d.CodiceRegolaDistribuzione4
                    pnLine.CostingCode5 = d.CodiceRegolaDistribuzione5

                    FillCampiOggettoOrigineMaster(pnLine, d)

                    If d.IdFiliale.HasValue Then pnLine.BPLID = d.IdFiliale.Value
                    pnHead.Lines.Add(pnLine)

                    ' The counter-line exchanges the row line's debit and credit, which keeps each
                    ' pair, and so the entry, balanced.
                    pnLine = New JournalVouchersStructure.JournalEntryLine
                    pnLine.AccountCode = Account
                    pnLine.Credit = DebBet
                    pnLine.Debit = CreBet
                    pnLine.ProjectCode = d.CodiceProgetto
                    pnLine.Reference1 = GetCodiceBP(d)

                    ' Distribution rules always go on the row's own line, but on the counter-line
                    ' only when this setting is on.
                    If RingParams.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto Then
                        pnLine.CostingCode = d.CodiceRegolaDistribuzione
                        pnLine.CostingCode2 = d.CodiceRegolaDistribuzione2
                        pnLine.CostingCode3 = d.CodiceRegolaDistribuzione3
                        pnLine.CostingCode4 = d.CodiceRegolaDistribuzione4
                        pnLine.CostingCode5 = d.CodiceRegolaDistribuzione5
                    End If

                    FillCampiOggettoOrigineMaster(pnLine, d)

                    If d.IdFiliale.HasValue Then pnLine.BPLID = d.IdFiliale.Value
                    pnHead.Lines.Add(pnLine)

                End If
            Next

            ' jov is only modified here, never reassigned, so the caller's voucher receives the
            ' entry through the shared reference.
            jov.JournalEntries.Add(pnHead)

        End Sub


        ''' <summary>
        ''' Writes the origin object type, id and line into both lines. The master fields point to
        ''' the row itself when it has no master, and otherwise to the master object.
        ''' </summary>
        Private Shared Sub FillCampiOggettoOrigineMaster(PnLine As JournalVouchersStructure.JournalEntryLine,
                                                         docOrig As DtoProspettoRateo)
            With PnLine.UserFields
                .SetValue("U_RING_RR_Orig_ObjTy", docOrig.ObjType)
                .SetValue("U_RING_RR_Orig_ObjId", docOrig.IdDocumento)
                .SetValue("U_RING_RR_Orig_ObjLi", docOrig.IdRiga)
                If IsMaster(docOrig) Then
                    .SetValue("U_RING_RR_Mast_ObjTy", docOrig.ObjType)
                    .SetValue("U_RING_RR_Mast_ObjId", docOrig.IdDocumento)
                Else
                    .SetValue("U_RING_RR_Mast_ObjTy", docOrig.ObjTypeMaster)
                    .SetValue("U_RING_RR_Mast_ObjId", docOrig.IdOggettoMaster)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Builds the line memo. Master rows use a pattern with placeholders replaced from the row,
        ''' while non-master rows use their own Nota verbatim. Null becomes empty, and the result is
        ''' truncated to maxLength characters.
        ''' </summary>
        Private Shared Function GetOsservazioni(osservazioniUtente As String, applicaOsservazioniPrimaNota As Boolean, docOrig As DtoProspettoRateo, maxLength As Integer) As String
            Dim pattern As String
            Dim osservazioni As String
            If IsMaster(docOrig) Then
                ' Object type 30, which GetObjSegni treats as a journal entry when there is no
                ' master, uses the user pattern only when applicaOsservazioniPrimaNota is set.
                ' Otherwise it uses the row's own Nota, whose placeholders are then replaced as
                ' well. Other object types always use the user pattern.
                pattern = If(docOrig.ObjType = CStr(30),
                             If(applicaOsservazioniPrimaNota, osservazioniUtente, docOrig.Nota),
                             osservazioniUtente)

                osservazioni = pattern
                If Not String.IsNullOrWhiteSpace(osservazioni) Then
                    osservazioni = osservazioni.Replace("[RateoRisconto]", docOrig.Tipo.ToString())
                    osservazioni = osservazioni.Replace("[TipoDoc]", docOrig.TipoDoc)
                    osservazioni = osservazioni.Replace("[NumDoc]", docOrig.NumeroDoc)
                    osservazioni = osservazioni.Replace("[DataDoc]", docOrig.DataRegDoc.ToShortDateString)
                    osservazioni = osservazioni.Replace("[RagioneSociale]", docOrig.RagioneSociale)
                    osservazioni = osservazioni.Replace("[DescrPN]", docOrig.DescrizionePrimaNota)
                End If
            Else
                osservazioni = docOrig.Nota
            End If
            ' Both branches can yield Nothing, so it is normalised before Substring.
            osservazioni = If(osservazioni, "")
            osservazioni = osservazioni.Substring(0, Math.Min(osservazioni.Length, maxLength))
            Return osservazioni
        End Function

        ''' <summary>
        ''' A row counts as master when it carries no master object type, blank or whitespace
        ''' included.
        ''' </summary>
        Private Shared Function IsMaster(dto As DtoProspettoRateo) As Boolean
            Return String.IsNullOrWhiteSpace(dto.ObjTypeMaster)
        End Function

        Private Shared Sub Swap(ByRef v1 As Decimal, ByRef v2 As Decimal)
            Dim vt = v1
            v1 = v2
            v2 = vt
        End Sub

        Private Shared Sub Swap(ByRef v1 As String, ByRef v2 As String)
            Dim vt = v1
            v1 = v2
            v2 = vt
        End Sub

        ''' <summary>
        ''' Checks each distinct, non-blank project code on the rows through the DI API projects
        ''' service. It collects every problem instead of stopping at the first, and returns False
        ''' with the messages joined by newlines.
        ''' </summary>
        Private Shared Function ValidaGenera(
                        documenti As IEnumerable(Of DtoProspettoRateo),
                        dataRegistrazione As Date,
                        ByRef messaggioValidazione As String) As Boolean
            messaggioValidazione = ""
            Dim codiciProgetto = documenti.Where(Function(Doc) Not String.IsNullOrWhiteSpace(Doc.CodiceProgetto)).Select(Function(Doc) Doc.CodiceProgetto).Distinct.ToList
            ' With no project codes, the service is never contacted and validation passes.
            If codiciProgetto.Any Then
                Dim messaggi = New List(Of String)
                Dim service As SAPbobsCOM.IProjectsService = AddOn.GetCompany.GetCompanyService.GetBusinessService(SAPbobsCOM.ServiceTypes.ProjectsService)
                Dim params As SAPbobsCOM.ProjectParams = service.GetDataInterface(SAPbobsCOM.ProjectsServiceDataInterfaces.psProjectParams)
                For Each codice In codiciProgetto
                    params.Code = codice
                    Dim prj As SAPbobsCOM.Project
                    ' A failed lookup adds a message and skips the active and date checks for that
                    ' code.
                    Try
                        prj = service.GetProject(params)
                    Catch ex As Exception
                        messaggi.Add($"Errore in GetProject {codice}: {ex.Message}")
                        Continue For
                    End Try
                    If prj.Active = SAPbobsCOM.BoProjectActiveEnum.tNO Then
                        messaggi.Add($"Progetto {codice} - {prj.Name}: non attivo.")
                    Else
                        ' Each bound is checked only when it is set, according to DateIsNotNull.
                        ' Both bounds count as valid days, since only strictly earlier or later
                        ' dates fail.
                        If DateIsNotNull(prj.ValidFrom) AndAlso dataRegistrazione < prj.ValidFrom Then
                            messaggi.Add($"Progetto {codice} - {prj.Name}: data di registrazione ({dataRegistrazione.ToShortDateString}) non inclusa nel periodo di validità del progetto.")
                        ElseIf DateIsNotNull(prj.ValidTo) AndAlso dataRegistrazione > prj.ValidTo Then
                            messaggi.Add($"Progetto {codice} - {prj.Name}: data di registrazione ({dataRegistrazione.ToShortDateString}) non inclusa nel periodo di validità del progetto.")
                        End If
                    End If
                Next
                If messaggi.Any Then
                    messaggioValidazione = String.Join(Environment.NewLine, messaggi)
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Lazily yields consecutive chunks of up to chunksize items. Example: 5 items in chunks of
        ''' 2 give 2, 2 and 1. Every Skip enumerates the source again, and each chunk is itself
        ''' lazy. The source must be nonempty or chunksize positive, or the loop never ends.
        ''' </summary>
        Private Shared Iterator Function Split(Of T)(source As IEnumerable(Of T), chunksize As Integer) As IEnumerable(Of IEnumerable(Of T))
            Dim offset = 0
            While source.Skip(offset).Any
                Yield source.Skip(offset).Take(chunksize)
                offset += chunksize
            End While
        End Function

    End Class


#Region "helper function retrieve obj type"

    ''' <summary>
    ''' Object type 30 maps to journal entries when there is no master, and otherwise to the
    ''' master's object type. Every other type is converted directly from ObjType.
    ''' </summary>
    Private Shared Function GetObjSegni(dto As DtoProspettoRateo) As SAPbobsCOM.BoObjectTypes
        If CInt(dto.ObjType) = 30 Then
            Return If(String.IsNullOrWhiteSpace(dto.ObjTypeMaster), SAPbobsCOM.BoObjectTypes.oJournalEntries, CType(dto.ObjTypeMaster, SAPbobsCOM.BoObjectTypes))
        Else
            Return CType(dto.ObjType, SAPbobsCOM.BoObjectTypes)
        End If
    End Function

#End Region


#Region "helper function retrieve attivo/passivo"

    Private Shared Function GetAttivoPassivo(dto As DtoProspettoRateo) As EnAttivoPassivo
        Return GetAttivoPassivo(GetObjSegni(dto),
                                dto.Conto,
                                dto.TipoConto,
                                dto.Tipo)
    End Function

    ''' <summary>
    ''' Sales invoices and credit notes give Passivo, and purchase invoices and credit notes give
    ''' Attivo. Journal entries follow the account type. A rateo then flips the result, so a rateo
    ''' from a sales invoice goes to contoAttivo.
    ''' </summary>
    Private Shared Function GetAttivoPassivo(objTypeSegni As SAPbobsCOM.BoObjectTypes,
                                             codiceConto As String,
                                             tipoConto As DtoProspettoRateo.EnTipoConto,
                                             tipoRettifica As DtoProspettoRateo.EnTipoRettifica) As EnAttivoPassivo
        Dim attivoPassivo As EnAttivoPassivo

        Select Case objTypeSegni
            Case SAPbobsCOM.BoObjectTypes.oInvoices,
                 SAPbobsCOM.BoObjectTypes.oCreditNotes
                attivoPassivo = EnAttivoPassivo.Passivo
            Case SAPbobsCOM.BoObjectTypes.oPurchaseInvoices,
                 SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
                attivoPassivo = EnAttivoPassivo.Attivo
            ' For journal entries the side cannot come from the document type, so the account's
            ' type decides. An account of type Altro, or one not found in the chart of accounts,
            ' raises an error.
            Case SAPbobsCOM.BoObjectTypes.oJournalEntries
                ' il risconto può essere di qualunque tipo
                Select Case tipoConto

                    Case DtoProspettoRateo.EnTipoConto.Attivo
                        attivoPassivo = EnAttivoPassivo.Attivo

                    Case DtoProspettoRateo.EnTipoConto.Passivo
                        attivoPassivo = EnAttivoPassivo.Passivo

                    Case DtoProspettoRateo.EnTipoConto.Altro
                        Throw New ApplicationException(
                            $"Il conto {codiceConto} è di tipo '{NameOf(DtoProspettoRateo.EnTipoConto.Altro)}'")

                    Case Else
                        Throw New ApplicationException($"Il conto {codiceConto} non è stato trovato nel piano dei conti")

                End Select
            Case Else
                Throw New ApplicationException("Tipo documento " & objTypeSegni & " non supportato.")
        End Select

        If tipoRettifica = DtoProspettoRateo.EnTipoRettifica.RateoAttivo Then
            Select Case attivoPassivo
                Case EnAttivoPassivo.Attivo
                    attivoPassivo = EnAttivoPassivo.Passivo
                Case EnAttivoPassivo.Passivo
                    attivoPassivo = EnAttivoPassivo.Attivo
            End Select
        End If

        Return attivoPassivo

    End Function

#End Region

#Region "retrieve primnota generate"

    ''' <summary>
    ''' Returns the journal entries linked to the given master object, delegating straight to the
    ''' data layer.
    ''' </summary>
    Public Shared Function GetPrimeNoteGenerate(masterObjType As String, masterId As Integer) As IList(Of DtoPrimaNota)
        Return DAL.DocumentoDM.RateiRisconti.GetPrimeNoteGenerate(masterObjType, masterId)
    End Function

#End Region

End Class
