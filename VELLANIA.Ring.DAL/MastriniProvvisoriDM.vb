' Builds and runs SQL through B1Helper.ExecuteQuery to produce ledger lists, opening balances and
' detail rows for business partners or G/L accounts. Each result merges three sources: posted
' journal lines (JDT1), lines of journal batches still open (BTF1 joined to OBTF with BtfStatus
' 'O'), and open drafts in ODRF/DRF1 selected by BOZZEDOC_WHERE. Every WHERE piece is built as a
' chain of " AND ..." fragments, and the first five characters are cut off to form the real WHERE.
' The expected call order is GetElencoBP or GetElencoConti first. SetSaldoAperturaBP or
' SetSaldoAperturaConti then add opening balances onto those same objects, matched by code. The
' detail functions, including the draft variant, return rows in one shared DTO shape.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi

Public Class MastriniProvvisoriDM
    ''' <summary>
    ''' Draft selection shared by SetSaldoAperturaDaBozzeDoc and GetMastriniDettaglioBozzeDoc.
    ''' Callers append fragments that begin with " AND ", so the trailing space must stay.
    ''' GetElencoBP and GetElencoConti write the same condition out inline, so a change here must be
    ''' repeated there.
    ''' </summary>
    Private Const BOZZEDOC_WHERE As String = "WHERE T0.""ObjType"" IN ('13', '14', '18', '19') AND T0.""DocStatus"" = 'O' AND T0.""U_BRABENEX_TIPOBOZZA"" = 'B' "

    ''' <summary>
    ''' Date restrictions for the list queries. Each active filter always gets its upper bound. When
    ''' an opening balance is shown, the user's "Da" date is deliberately ignored: a code with
    ''' movements only before the period still appears, carrying its opening balance. In that case
    ''' the lower bound becomes the fiscal-year start, and only for ProgressivoAdInizioEsercizio;
    ''' otherwise there is no lower bound. Example: with registration from the 10th to the 20th and
    ''' a progressive opening balance, the result is RefDate &lt;= the 20th AND RefDate &gt;= year
    ''' start. The Da date is not used.
    ''' </summary>
    Private Shared Function GetWhereElenco(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, nomeCampoDataRegistrazione As String, nomeCampoDataScadenza As String, nomeCampoDataDocumento As String) As String
        Dim where As String = ""

        If filtri.FiltroDataRegistrazione Then
            If filtri.DataRegistrazioneA.HasValue Then
                where = where & " AND " & nomeCampoDataRegistrazione & " <= '" & filtri.DataRegistrazioneA.Value.ToSql & "' "
            End If
            If filtri.MostraSaldoDiApertura Then
                If filtri.TipoCalcoloSaldoApertura = FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.ProgressivoAdInizioEsercizio Then
                    ' dataInizioEsercizio.Value throws InvalidOperationException if the caller
                    ' passes Nothing while ProgressivoAdInizioEsercizio is selected; the same
                    ' holds in the two blocks below.
                    where = where & " AND " & nomeCampoDataRegistrazione & " >= '" & dataInizioEsercizio.Value.ToSql & "' "
                End If
            ElseIf filtri.DataRegistrazioneDa.HasValue Then
                where = where & " AND " & nomeCampoDataRegistrazione & " >= '" & filtri.DataRegistrazioneDa.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataScadenza Then
            If filtri.DataScadenzaA.HasValue Then
                where = where & " AND " & nomeCampoDataScadenza & " <= '" & filtri.DataScadenzaA.Value.ToSql & "' "
            End If
            If filtri.MostraSaldoDiApertura Then
                If filtri.TipoCalcoloSaldoApertura = FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.ProgressivoAdInizioEsercizio Then
                    where = where & " AND " & nomeCampoDataScadenza & " >= '" & dataInizioEsercizio.Value.ToSql & "' "
                End If
            ElseIf filtri.DataScadenzaDa.HasValue Then
                where = where & " AND " & nomeCampoDataScadenza & " >= '" & filtri.DataScadenzaDa.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataDocumento Then
            If filtri.DataDocumentoA.HasValue Then
                where = where & " AND " & nomeCampoDataDocumento & " <= '" & filtri.DataDocumentoA.Value.ToSql & "' "
            End If
            If filtri.MostraSaldoDiApertura Then
                If filtri.TipoCalcoloSaldoApertura = FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.ProgressivoAdInizioEsercizio Then
                    where = where & " AND " & nomeCampoDataDocumento & " >= '" & dataInizioEsercizio.Value.ToSql & "' "
                End If
            ElseIf filtri.DataDocumentoDa.HasValue Then
                where = where & " AND " & nomeCampoDataDocumento & " >= '" & filtri.DataDocumentoDa.Value.ToSql & "' "
            End If
        End If

        Return where
    End Function

    ''' <summary>
    ''' Adds opening balances from posted lines and open batch lines onto the items already in
    ''' elencoBpConti. The amounts are added with +=, so calling this twice on one list doubles
    ''' them. Codes returned by the query but absent from the list are dropped. In account mode
    ''' there is no account filter, so the query sums every account, and only the ones in the list
    ''' are used.
    ''' </summary>
    Private Shared Sub SetSaldoApertura(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, campoChiave As String, businessPartners As Boolean, ByRef elencoBpConti As IList(Of DtoMastriniProvvisoriBpConto))
        Dim sqlJournalEntries As String
        Dim sqlProvvisori As String
        Dim where As String = ""
        Dim groupBy As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriBpConto) = New List(Of DtoMastriniProvvisoriBpConto)

        where = GetWhereDateSaldoApertura(filtri, dataInizioEsercizio, "T0.""RefDate""", "T0.""DueDate""", "T0.""TaxDate""")
        If businessPartners Then
            where = where & GetWhereBP(filtri, "T1")
            ' Keeps only lines whose ShortName differs from Account, the lines that the OCRD join
            ' matches by ShortName; lines where ShortName equals Account are excluded.
            where = where & " AND T0.""Account"" <> T0.""ShortName"""
        End If
        If where <> "" Then where = "WHERE " & where.Substring(5)
        ' HAVING drops codes whose debit equals credit in local, system and foreign amounts alike,
        ' so fully balanced codes return no row and keep their current balance.
        groupBy = " GROUP BY T0." & """" & campoChiave & """" & " HAVING SUM(T0.""Debit"") <> SUM(T0.""Credit"") OR SUM(T0.""SYSDeb"") <> SUM(T0.""SYSCred"") OR SUM(T0.""FCDebit"") <> SUM(T0.""FCCredit"") "

        ' Both queries share the same where and groupBy text, so GetSqlSaldoApertura must keep T0
        ' as the line table and T1 as OCRD for the fragments to resolve.
        sqlJournalEntries = GetSqlSaldoApertura(campoChiave, "JDT1", businessPartners, False, where, groupBy)
        sqlProvvisori = GetSqlSaldoApertura(campoChiave, "BTF1", businessPartners, True, where, groupBy)

        Dim rs As SAPbobsCOM.Recordset
        Dim r As DtoMastriniProvvisoriBpConto
        ' UNION ALL is required here: plain UNION would merge a JDT1 row and a BTF1 row that
        ' happen to hold identical sums, losing one of them. As a result, one code can come back
        ' as up to two rows.
        rs = B1Helper.ExecuteQuery(sqlJournalEntries & vbNewLine & " UNION ALL " & vbNewLine & sqlProvvisori & vbNewLine)
        While Not rs.EoF
            r = New DtoMastriniProvvisoriBpConto
            r.CodiceBpConto = rs.Fields.Item(campoChiave).Value.ToString
            ' Balance is debit minus credit. SYSDeb and SYSCred only take part in the HAVING test
            ' and are not stored.
            r.SaldoInizialeDivisaInterna = CDec(rs.Fields.Item("Debit").Value) - CDec(rs.Fields.Item("Credit").Value)
            r.SaldoInizialeDivisaEsterna = CDec(rs.Fields.Item("FCDebit").Value) - CDec(rs.Fields.Item("FCCredit").Value)
            saldi.Add(r)
            rs.MoveNext()
        End While

        For Each bpConto In elencoBpConti
            ' Every matching row is summed, because UNION ALL can return the same code once per
            ' source. Example: a JDT1 row with debit 500 and credit 200, plus a BTF1 row with
            ' credit 100, gives 300 + (-100) = 200 added to the item.
            For Each r In saldi.Where(Function(d) d.CodiceBpConto = bpConto.CodiceBpConto)
                bpConto.SaldoInizialeDivisaInterna += r.SaldoInizialeDivisaInterna
                bpConto.SaldoInizialeDivisaEsterna += r.SaldoInizialeDivisaEsterna
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds one aggregated branch of the opening-balance union; the column list is identical for
    ''' both tables so the UNION ALL lines up. The BalDue columns are selected but not read by
    ''' SetSaldoApertura.
    ''' </summary>
    Private Shared Function GetSqlSaldoApertura(campoChiave As String, nomeTabella As String, businessPartners As Boolean, provvisori As Boolean, where As String, groupBy As String) As String
        Dim sql As String

        sql = "Select T0.""" & campoChiave & """, " &
            "SUM(T0.""Credit"") As ""Credit"", SUM(T0.""Debit"") As ""Debit"", " &
            "SUM(T0.""SYSCred"") As ""SYSCred"", SUM(T0.""SYSDeb"") As ""SYSDeb"", " &
            "SUM(T0.""FCCredit"") As ""FCCredit"", SUM(T0.""FCDebit"") As ""FCDebit"", " &
            "SUM(T0.""BalDueCred"") As ""BalDueCred"", SUM(T0.""BalDueDeb"") As ""BalDueDeb"", " &
            "SUM(T0.""BalFcCred"") As ""BalFcCred"", SUM(T0.""BalFcDeb"") As ""BalFcDeb"" " &
            "FROM  """ & nomeTabella & """ T0 "

        If businessPartners Then
            ' LEFT join, so with no BP filters, lines whose ShortName has no OCRD row still count.
            ' Any GetWhereBP condition on T1 then excludes them.
            sql = sql & " LEFT OUTER JOIN ""OCRD"" T1 On T1.""CardCode"" = T0.""ShortName"" "
        End If

        If provvisori Then
            ' Restricts batch lines to batches still open; JDT1 gets no such join, so every posted
            ' line in range counts.
            sql = sql & "INNER JOIN ""OBTF"" T2 On T0.""TransId"" = T2.""TransId"" And T0.""BatchNum"" = T2.""BatchNum"" And T2.""BtfStatus"" = 'O' "
        End If

        sql = sql & where & groupBy

        Return sql
    End Function

    ''' <summary>
    ''' Chooses the boundary between opening balance and detail. Priority is registration date, then
    ''' document date, then due date, each used only if its filter is on and has a "Da" value. The
    ''' strict &lt; here pairs with the &gt;= used by the detail queries, so each line falls in
    ''' exactly one of the two. Example: registration filter off, document filter from some day D,
    ''' due filter also set → TaxDate &lt; D. If none qualifies, ApplicationException is thrown.
    ''' </summary>
    Private Shared Function GetWhereDateSaldoApertura(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, nomeCampoDataRegistrazione As String, nomeCampoDataScadenza As String, nomeCampoDataDocumento As String) As String
        Dim dataRiferimento As Date
        Dim nomeCampoDataRiferimento As String = ""
        Dim where As String = ""

        'Determino la data minima del filtro
        If filtri.FiltroDataRegistrazione And filtri.DataRegistrazioneDa.HasValue Then
            dataRiferimento = filtri.DataRegistrazioneDa.Value
            nomeCampoDataRiferimento = nomeCampoDataRegistrazione
        End If
        If nomeCampoDataRiferimento = "" Then
            If filtri.FiltroDataDocumento And filtri.DataDocumentoDa.HasValue Then
                dataRiferimento = filtri.DataDocumentoDa.Value
                nomeCampoDataRiferimento = nomeCampoDataDocumento
            End If
        End If
        If nomeCampoDataRiferimento = "" Then
            If filtri.FiltroDataScadenza And filtri.DataScadenzaDa.HasValue Then
                dataRiferimento = filtri.DataScadenzaDa.Value
                nomeCampoDataRiferimento = nomeCampoDataScadenza
            End If
        End If
        If nomeCampoDataRiferimento = "" Then
            Throw New ApplicationException("Non è possibile effettuare il calcolo del saldo di apertura.")
        End If

        where = where & " AND " & nomeCampoDataRiferimento & " < '" & dataRiferimento.ToSql & "' "

        ' Progressive mode also bounds from the year start on the same chosen field; this needs
        ' dataInizioEsercizio to have a value.
        If filtri.TipoCalcoloSaldoApertura = FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.ProgressivoAdInizioEsercizio Then
            where = where & " AND " & nomeCampoDataRiferimento & " >= '" & dataInizioEsercizio.Value.ToSql & "' "
        End If

        Return where
    End Function

    ''' <summary>
    ''' Detail lines for the full inclusive range of each active date filter, with no
    ''' opening-balance handling. In BP mode the OCRD alias is T10, because T1 is taken by the batch
    ''' or journal header in GetSqlMastriniDettaglio.
    ''' </summary>
    Private Shared Function GetMastriniDettaglio(filtri As FiltriOpzioniMastriniProvvisori, businessPartners As Boolean) As IList(Of DtoMastriniProvvisoriDettaglio)
        Dim sqlJournalEntries As String
        Dim sqlProvvisori As String
        Dim where As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriDettaglio) = New List(Of DtoMastriniProvvisoriDettaglio)

        If filtri.FiltroDataRegistrazione Then
            If filtri.DataRegistrazioneDa.HasValue Then
                where = where & " AND T0.""RefDate"" >= '" & filtri.DataRegistrazioneDa.Value.ToSql & "' "
            End If
            If filtri.DataRegistrazioneA.HasValue Then
                where = where & " AND T0.""RefDate"" <= '" & filtri.DataRegistrazioneA.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataScadenza Then
            If filtri.DataScadenzaDa.HasValue Then
                where = where & " AND T0.""DueDate"" >= '" & filtri.DataScadenzaDa.Value.ToSql & "' "
            End If
            If filtri.DataScadenzaA.HasValue Then
                where = where & " AND T0.""DueDate"" <= '" & filtri.DataScadenzaA.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataDocumento Then
            If filtri.DataDocumentoDa.HasValue Then
                where = where & " AND T0.""TaxDate"" >= '" & filtri.DataDocumentoDa.Value.ToSql & "' "
            End If
            If filtri.DataDocumentoA.HasValue Then
                where = where & " AND T0.""TaxDate"" <= '" & filtri.DataDocumentoA.Value.ToSql & "' "
            End If
        End If

        If businessPartners Then
            where = where & GetWhereBP(filtri, "T10")
            where = where & " AND T0.""Account"" <> T0.""ShortName"""
        Else
            ' Account codes are quoted with embedded quotes doubled. Conti must hold at least one
            ' code; with none, Substring(2) on the empty string throws
            ' ArgumentOutOfRangeException.
            Dim elencoConti As String = ""
            For i As Integer = 0 To filtri.Conti.Count - 1
                elencoConti = elencoConti & ", '" & Replace(filtri.Conti(i), "'", "''") & "'"
            Next
            where = where & " AND T0.""Account"" IN (" & elencoConti.Substring(2) & ")"
        End If

        ' Both branches above always add a fragment, so the WHERE is always present.
        If where <> "" Then where = "WHERE " & where.Substring(5)

        sqlJournalEntries = GetSqlMastriniDettaglio("JDT1", businessPartners, False, where)
        sqlProvvisori = GetSqlMastriniDettaglio("BTF1", businessPartners, True, where)

        Dim rs As SAPbobsCOM.Recordset
        Dim r As DtoMastriniProvvisoriDettaglio
        ' The ORDER BY applies to the whole union and refers to output column names, so both
        ' branches must keep RefDate, TransId and BatchNum in their select lists.
        rs = B1Helper.ExecuteQuery(sqlJournalEntries & vbNewLine & " UNION ALL " & vbNewLine & sqlProvvisori & vbNewLine & " ORDER BY ""RefDate"", ""TransId"", ""BatchNum""")
        While Not rs.EoF
            r = RecordsetToDtoDettaglio(rs, businessPartners)
            saldi.Add(r)
            rs.MoveNext()
        End While

        Return saldi
    End Function

    ''' <summary>
    ''' One branch of the detail union. The TIPO literal ('D' posted, 'P' batch) is how
    ''' RecordsetToDtoDettaglio sets Provvisoria. Both branches come from this one function, so
    ''' their column order matches. The text is written with bracket quoting and passed through
    ''' ReplaceSquareBracketsToDoubleQuotes before it is returned.
    ''' </summary>
    Private Shared Function GetSqlMastriniDettaglio(nomeTabella As String, businessPartners As Boolean, provvisori As Boolean, where As String) As String
        Dim sql As String
        Dim tipo As String
        Dim tipoRegistrazione As String

        If provvisori Then
            tipo = "P"
            tipoRegistrazione = "PNP"
        Else
            tipo = "D"
            tipoRegistrazione = "PN"
        End If

        sql = "SELECT '" & tipo & "' AS TIPO, '" & tipoRegistrazione & "' AS [TipoRegistrazione], T0.[TransId], T0.[Line_ID], T0.[Account], T0.[Debit], " &
            "T0.[Credit], T0.[SYSCred], T0.[SYSDeb], T0.[FCDebit], T0.[FCCredit], " &
            "T0.[FCCurrency], T0.[DueDate], T0.[SourceID], T0.[SourceLine], " &
            "T0.[ShortName], T0.[IntrnMatch], T0.[ExtrMatch], T0.[ContraAct], T0.[LineMemo], " &
            "T0.[Ref3Line], T0.[TransType], T0.[RefDate], T0.[Ref2Date], T0.[Ref1], " &
            "T0.[Ref2], T0.[CreatedBy], T0.[BaseRef], T0.[Project], T0.[TransCode], " &
            "T0.[ProfitCode], T0.[TaxDate], T0.[SystemRate], T0.[MthDate], T0.[ToMthSum], " &
            "T0.[UserSign], T0.[BatchNum], T0.[FinncPriod], T0.[RelTransId], T0.[RelLineID], " &
            "T0.[RelType], T0.[LogInstanc], T0.[VatGroup], T0.[BaseSum], T0.[VatRate], " &
            "T0.[Indicator], T0.[AdjTran], T0.[RevSource], T0.[ObjType], T0.[VatDate], " &
            "T0.[PaymentRef], T0.[SYSBaseSum], T0.[MultMatch], T0.[VatLine], T0.[VatAmount], " &
            "T0.[SYSVatSum], T0.[Closed], T0.[GrossValue], T0.[CheckAbs], T0.[LineType], " &
            "T0.[DebCred], T0.[SequenceNr], T0.[StornoAcc], T0.[BalDueDeb], T0.[BalDueCred], " &
            "T0.[BalFcDeb], T0.[BalFcCred], T0.[BalScDeb], T0.[BalScCred], T0.[IsNet], " &
            "T0.[DunWizBlck], T0.[DunnLevel], T0.[DunDate], T0.[TaxType], T0.[TaxPostAcc], " &
            "T0.[StaCode], T0.[StaType], T0.[TaxCode], T0.[ValidFrom], T0.[GrossValFc], " &
            "T0.[LvlUpdDate], T0.[OcrCode2], T0.[OcrCode3], T0.[OcrCode4], T0.[OcrCode5], " &
            "T0.[MIEntry], T0.[MIVEntry], T0.[ClsInTP], T0.[CenVatCom], T0.[MatType], " &
            "T0.[PstngType], T0.[ValidFrom2], T0.[ValidFrom3], T0.[ValidFrom4], T0.[ValidFrom5], " &
            "T0.[Location], T0.[WTaxCode], " &
            "T0.[EquVatRate], T0.[EquVatSum], T0.[SYSEquSum], T0.[TotalVat], " &
            "T0.[SYSTVat], T0.[WTLiable], T0.[WTLine], T0.[WTApplied], T0.[WTAppliedS], " &
            "T0.[WTAppliedF], T0.[WTSum], T0.[WTSumFC], T0.[WTSumSC], T0.[PayBlock], " &
            "T0.[PayBlckRef], T0.[LicTradNum], " &
            "T1.[FolioPref], T1.[FolioNum], T1.[DocSeries], " &
            "T3.[AcctName], T4.[CardName], T2.[PrjName], T11.[SeriesName] " &
            "FROM  " & nomeTabella & " T0 "

        ' T1 is the header, OBTF limited to open batches or OJDT, supplying FolioPref, FolioNum
        ' and DocSeries; DocSeries feeds the NNM1 join.
        If provvisori Then
            sql = sql & "INNER JOIN [OBTF] T1 ON T1.[TransId] = T0.[TransId] AND T1.[BatchNum] = T0.[BatchNum] AND T1.[BtfStatus] = 'O' "
        Else
            sql = sql & "INNER JOIN [OJDT] T1 ON T1.[TransId] = T0.[TransId] "
        End If

        ' OACT and OCRD are both joined on ContraAct, so a contra code can produce an account name
        ' or a BP name; RecordsetToDtoDettaglio takes AcctName first and falls back to CardName.
        sql = sql & "LEFT OUTER JOIN [OPRJ] T2  ON  T2.[PrjCode] = T0.[Project] " &
           "LEFT OUTER JOIN [OACT] T3  ON  T3.[AcctCode] = T0.[ContraAct] " &
           "LEFT OUTER JOIN [OCRD] T4  ON  T4.[CardCode] = T0.[ContraAct] " &
           "LEFT OUTER JOIN [NNM1] T11  ON  T1.[DocSeries] = T11.[Series] "

        If businessPartners Then
            sql = sql & "LEFT OUTER JOIN [OCRD] T10 ON T10.[CardCode] = T0.[ShortName] "
        End If

        sql = sql & where

        sql = sql.ReplaceSquareBracketsToDoubleQuotes

        Return sql
    End Function

    ''' <summary>
    ''' Shared by journal detail and draft detail. The draft queries therefore alias their columns
    ''' to the names read here: TIPO, TipoRegistrazione, RefDate, DueDate, TaxDate, ShortName,
    ''' SeriesName, TransType, BaseRef, CreatedBy, TransId, Ref1, Ref2, Ref3Line, LineMemo,
    ''' ContraAct, AcctName, CardName and the four amount columns. A missing alias fails at
    ''' Fields.Item.
    ''' </summary>
    Private Shared Function RecordsetToDtoDettaglio(rs As SAPbobsCOM.Recordset, businessPartners As Boolean) As DtoMastriniProvvisoriDettaglio
        Dim r As DtoMastriniProvvisoriDettaglio = New DtoMastriniProvvisoriDettaglio

        r.Provvisoria = IIf(rs.Fields.Item("TIPO").Value.ToString = "P", True, False)
        ' Row kind comes from the caller's mode, not from the data: "B" for business partners, "C"
        ' for accounts.
        r.TipoRiga = IIf(businessPartners, "B", "C")
        r.TipoRegistrazione = CStr(rs.Fields.Item("TipoRegistrazione").Value)
        r.DataRegistrazione = CDate(rs.Fields.Item("RefDate").Value)
        r.DataScadenza = CDate(rs.Fields.Item("DueDate").Value)
        r.DataDocumento = CDate(rs.Fields.Item("TaxDate").Value)
        r.CodiceBpConto = rs.Fields.Item("ShortName").Value.ToString
        r.NomeSerie = rs.Fields.Item("SeriesName").Value.ToString
        r.TipoDoc = rs.Fields.Item("TransType").Value.ToString
        ' Display text is the code that ServiziDocumento returns for TransType, a space, then
        ' BaseRef.
        r.TipoDocNumero = ServiziDocumento.GetCodiceTipoDocumento(rs.Fields.Item("TransType").Value.ToString) & " " & rs.Fields.Item("BaseRef").Value.ToString
        r.IdDocumento = CInt(rs.Fields.Item("CreatedBy").Value)
        ' When TransType is "-1" the batch number is shown instead of TransId.
        If r.TipoDoc = "-1" Then
            r.NumeroTransazione = CStr(rs.Fields.Item("BatchNum").Value)
        Else
            r.NumeroTransazione = CStr(rs.Fields.Item("TransId").Value)
        End If
        r.Riferimento1 = rs.Fields.Item("Ref1").Value.ToString
        r.Riferimento2 = rs.Fields.Item("Ref2").Value.ToString
        r.Riferimento3 = rs.Fields.Item("Ref3Line").Value.ToString
        r.Osservazioni = rs.Fields.Item("LineMemo").Value.ToString
        r.ContoContropartita = rs.Fields.Item("ContraAct").Value.ToString
        ' An empty AcctName means the contra code did not match an account, so the BP name is
        ' used.
        If rs.Fields.Item("AcctName").Value.ToString <> "" Then
            r.DescrizioneConto = rs.Fields.Item("AcctName").Value.ToString
        Else
            r.DescrizioneConto = rs.Fields.Item("CardName").Value.ToString
        End If
        r.DareDivisaInterna = CDec(rs.Fields.Item("Debit").Value)
        r.AvereDivisaInterna = CDec(rs.Fields.Item("Credit").Value)
        r.DareDivisaEsterna = CDec(rs.Fields.Item("FCDebit").Value)
        r.AvereDivisaEsterna = CDec(rs.Fields.Item("FCCredit").Value)
        ' Sort key defaults to the transaction number; GetMastriniDettaglioBozzeDoc overwrites it
        ' for drafts.
        r.NumeroTransazionePerOrdinamento = r.NumeroTransazione

        Return r
    End Function

    ''' <summary>
    ''' BP restrictions on the OCRD alias given by the caller. The code range is inclusive, with
    ''' quotes doubled. When a group is set, the customer and supplier conditions are ORed. Example:
    ''' only GruppoClienti = 5 gives AND ((CardType = 'C' AND GroupCode = 5) OR (CardType = 'S')),
    ''' so all suppliers still pass, while any CardType other than 'C' or 'S' is excluded.
    ''' </summary>
    Private Shared Function GetWhereBP(filtri As FiltriOpzioniMastriniProvvisori, AliasOCRD As String) As String
        Dim where As String = ""

        If filtri.DaCodiceBP <> "" Then
            where = where & " AND " & AliasOCRD & ".""CardCode"" >= '" & Replace(filtri.DaCodiceBP, "'", "''") & "' "
        End If

        If filtri.ACodiceBP <> "" Then
            where = where & " AND " & AliasOCRD & ".""CardCode"" <= '" & Replace(filtri.ACodiceBP, "'", "''") & "' "
        End If

        If filtri.GruppoClienti.HasValue Or filtri.GruppoFornitori.HasValue Then
            Dim whereCR As String = ""

            whereCR = whereCR & " OR (" & AliasOCRD & ".""CardType"" = 'C'"
            If filtri.GruppoClienti.HasValue Then
                ' The group value is inserted unquoted, as its ToString text.
                whereCR = whereCR & " AND " & AliasOCRD & ".""GroupCode"" = " & filtri.GruppoClienti.Value.ToString
            End If
            whereCR = whereCR & ")"

            whereCR = whereCR & " OR (" & AliasOCRD & ".""CardType"" = 'S'"
            If filtri.GruppoFornitori.HasValue Then
                whereCR = whereCR & " AND " & AliasOCRD & ".""GroupCode"" = " & filtri.GruppoFornitori.Value.ToString
            End If
            whereCR = whereCR & ")"

            ' Substring(4) strips the leading " OR " from the first alternative.
            where = where & " AND (" & whereCR.Substring(4) & ")"
        End If

        Return where
    End Function

    ''' <summary>
    ''' Distinct BP codes with movements in range from posted lines, open batches and drafts. UNION
    ''' removes rows repeated across sources. Items start with only code and name, ready for
    ''' SetSaldoAperturaBP.
    ''' </summary>
    Public Shared Function GetElencoBP(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?) As IList(Of DtoMastriniProvvisoriBpConto)
        Dim sqlJournalEntries As String = ""
        Dim sqlProvvisori As String
        Dim sqlBozzeDoc As String
        Dim where As String = ""
        Dim whereBozzeDoc As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriBpConto) = New List(Of DtoMastriniProvvisoriBpConto)

        where = where & GetWhereElenco(filtri, dataInizioEsercizio, "T0.""RefDate""", "T0.""DueDate""", "T0.""TaxDate""")
        where = where & GetWhereBP(filtri, "T1")
        where = where & " AND T0.""Account"" <> T0.""ShortName"""
        If where <> "" Then where = "WHERE " & where.Substring(5)

        sqlJournalEntries = GetSqlElencoBp("JDT1") &
            where &
            " GROUP BY T0.""ShortName"", T1.""CardName"", T1.""CardType"" "

        sqlProvvisori = GetSqlElencoBp("BTF1") &
            "INNER JOIN ""OBTF"" T2 ON T0.""TransId"" = T2.""TransId"" AND T0.""BatchNum"" = T2.""BatchNum"" AND T2.""BtfStatus"" = 'O' " &
            where &
            " GROUP BY T0.""ShortName"", T1.""CardName"", T1.""CardType"" "

        ' Drafts use their own date columns (DocDate, DocDueDate) in the same three roles. The
        ' fragment is appended after the inline WHERE, so an empty result still leaves valid SQL.
        whereBozzeDoc = whereBozzeDoc & GetWhereElenco(filtri, dataInizioEsercizio, "T0.""DocDate""", "T0.""DocDueDate""", "T0.""TaxDate""")
        whereBozzeDoc = whereBozzeDoc & GetWhereBP(filtri, "T1")

        sqlBozzeDoc = "SELECT T0.""CardCode"" AS ""ShortName"", T0.""CardName"", T1.""CardType"" " &
            "FROM ""ODRF"" T0 " &
            "LEFT OUTER JOIN ""OCRD"" T1 ON T0.""CardCode"" = T1.""CardCode"" " &
            "WHERE T0.""ObjType"" IN ('13', '14', '18', '19') AND T0.""DocStatus"" = 'O' AND T0.""U_BRABENEX_TIPOBOZZA"" = 'B' " & whereBozzeDoc &
            "GROUP BY T0.""CardCode"", T0.""CardName"", T1.""CardType"""

        Dim rs As SAPbobsCOM.Recordset
        Dim r As DtoMastriniProvvisoriBpConto
        ' Ordered by CardType, then code, across all three sources.
        rs = B1Helper.ExecuteQuery(sqlJournalEntries & vbNewLine & " UNION " & vbNewLine &
                sqlProvvisori & vbNewLine & " UNION " & vbNewLine &
                sqlBozzeDoc & vbNewLine & " ORDER BY ""CardType"", ""ShortName""")
        While Not rs.EoF
            r = New DtoMastriniProvvisoriBpConto
            r.CodiceBpConto = rs.Fields.Item("ShortName").Value.ToString
            r.Descrizione = rs.Fields.Item("CardName").Value.ToString
            saldi.Add(r)
            rs.MoveNext()
        End While

        Return saldi
    End Function

    ''' <summary>
    ''' Returns SELECT, FROM and the OCRD join with no WHERE; callers append extra joins, the where
    ''' and GROUP BY. OCRD must stay aliased T1 for GetWhereBP(filtri, "T1").
    ''' </summary>
    Private Shared Function GetSqlElencoBp(nomeTabella As String) As String
        Return "SELECT T0.""ShortName"", T1.""CardName"", T1.""CardType"" " &
                "FROM """ & nomeTabella & """ T0  " &
                " LEFT OUTER  JOIN ""OCRD"" T1 " &
                " ON  T1.""CardCode"" = T0.""ShortName"" "
    End Function

    ''' <summary>
    ''' Call after GetElencoBP on its result. Both passes add onto the items, first posted and
    ''' open-batch lines, then drafts.
    ''' </summary>
    Public Shared Sub SetSaldoAperturaBP(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, ByRef listaBP As IList(Of DtoMastriniProvvisoriBpConto))
        'Questo saldo tiene conto dei provvisori e dei documenti provvisori già contabilizzati
        SetSaldoApertura(filtri, dataInizioEsercizio, "ShortName", True, listaBP)
        'Questa sub tiene conto delle bozze dei documenti provvisori non contabilizzati
        SetSaldoAperturaDaBozzeDoc(filtri, dataInizioEsercizio, True, listaBP)
    End Sub

    ''' <summary>
    ''' BP-mode wrapper over GetMastriniDettaglio.
    ''' </summary>
    Public Shared Function GetMastriniDettaglioBP(filtri As FiltriOpzioniMastriniProvvisori) As IList(Of DtoMastriniProvvisoriDettaglio)
        Return GetMastriniDettaglio(filtri, True)
    End Function

    ''' <summary>
    ''' Distinct accounts with lines in range from posted lines, open batches and draft lines.
    ''' Unlike the BP list, no account filter is applied, so every account with movements appears.
    ''' </summary>
    Public Shared Function GetElencoConti(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?) As IList(Of DtoMastriniProvvisoriBpConto)
        Dim sql As String
        Dim sqlBozzeDoc As String
        Dim where As String = ""
        Dim whereBozzeDoc As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriBpConto) = New List(Of DtoMastriniProvvisoriBpConto)

        where = where & GetWhereElenco(filtri, dataInizioEsercizio, "T0.""RefDate""", "T0.""DueDate""", "T0.""TaxDate""")
        ' With no date filter active, where stays empty and no WHERE is added.
        If where <> "" Then where = "WHERE " & where.Substring(5)

        sql = "SELECT T0.""Account"", T1.""AcctName"" FROM  ""JDT1"" T0 " &
            "LEFT OUTER JOIN ""OACT"" T1 ON T0.""Account"" = T1.""AcctCode"" " & where & " GROUP BY T0.""Account"", T1.""AcctName"" " & vbNewLine &
            "UNION " & vbNewLine &
            "SELECT T0.""Account"", T1.""AcctName"" FROM  ""BTF1"" T0 " &
            "LEFT OUTER JOIN ""OACT"" T1 ON T0.""Account"" = T1.""AcctCode"" " &
            "INNER JOIN ""OBTF"" T2 ON T0.""TransId"" = T2.""TransId"" AND T0.""BatchNum"" = T2.""BatchNum"" AND T2.""BtfStatus"" = 'O' " &
            where

        whereBozzeDoc = whereBozzeDoc & GetWhereElenco(filtri, dataInizioEsercizio, "T0.""DocDate""", "T0.""DocDueDate""", "T0.""TaxDate""")

        sqlBozzeDoc = "SELECT T2.""AcctCode"" AS ""Account"", T1.""AcctName"" FROM ""ODRF"" T0 INNER JOIN ""DRF1"" T2 ON T0.""DocEntry"" = T2.""DocEntry"" " &
            "LEFT OUTER JOIN ""OACT"" T1 ON T2.""AcctCode"" = T1.""AcctCode"" " &
            "WHERE T0.""ObjType"" IN ('13', '14', '18', '19') AND T0.""DocStatus"" = 'O' AND T0.""U_BRABENEX_TIPOBOZZA"" = 'B' " & whereBozzeDoc

        Dim rs As SAPbobsCOM.Recordset
        Dim r As DtoMastriniProvvisoriBpConto
        ' The BTF1 branch has no GROUP BY, but the UNION removes its duplicate rows.
        rs = B1Helper.ExecuteQuery(sql & "UNION " & vbNewLine & sqlBozzeDoc & vbNewLine & " ORDER BY ""Account""" & vbNewLine)
        While Not rs.EoF
            r = New DtoMastriniProvvisoriBpConto
            r.CodiceBpConto = rs.Fields.Item("Account").Value.ToString
            r.Descrizione = rs.Fields.Item("AcctName").Value.ToString
            saldi.Add(r)
            rs.MoveNext()
        End While

        Return saldi
    End Function

    ''' <summary>
    ''' Call after GetElencoConti on its result. Like the BP version, it makes two additive passes.
    ''' </summary>
    Public Shared Sub SetSaldoAperturaConti(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, ByRef listaConti As IList(Of DtoMastriniProvvisoriBpConto))
        'Questo saldo tiene conto dei provvisori e dei documenti provvisori registrati
        SetSaldoApertura(filtri, dataInizioEsercizio, "Account", False, listaConti)

        'Questa sub tiene conto delle bozze dei documenti provvisori non registrati
        SetSaldoAperturaDaBozzeDoc(filtri, dataInizioEsercizio, False, listaConti)
    End Sub

    ''' <summary>
    ''' Account-mode wrapper over GetMastriniDettaglio.
    ''' </summary>
    Public Shared Function GetMastriniDettaglioConti(filtri As FiltriOpzioniMastriniProvvisori) As IList(Of DtoMastriniProvvisoriDettaglio)
        Return GetMastriniDettaglio(filtri, False)
    End Function

    ''' <summary>
    ''' Opening balance from open drafts dated before the reference date. BP mode sums header totals
    ''' per CardCode. Account mode sums line totals per DRF1 account with debit and credit swapped.
    ''' Example: a type-13 draft totalling 122 with a line of 100 adds +122 to the BP and -100 to
    ''' that line's account.
    ''' </summary>
    Private Shared Sub SetSaldoAperturaDaBozzeDoc(filtri As FiltriOpzioniMastriniProvvisori, dataInizioEsercizio As Date?, businessPartners As Boolean, ByRef elencoBpConti As IList(Of DtoMastriniProvvisoriBpConto))
        Dim sql As String = ""
        Dim where As String = ""
        Dim groupBy As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriBpConto) = New List(Of DtoMastriniProvvisoriBpConto)

        ' Throws like SetSaldoApertura when no "Da" date exists. The fragment starts with " AND "
        ' and follows BOZZEDOC_WHERE.
        where = GetWhereDateSaldoApertura(filtri, dataInizioEsercizio,
            "T0.""DocDate""", "T0.""DocDueDate""", "T0.""TaxDate""")
        If businessPartners Then
            where = where & GetWhereBP(filtri, "T1")
            groupBy = " GROUP BY T0.""CardCode"" "
            sql = "SELECT T0.""CardCode"" AS ""CodiceBpConto"", "
            sql = sql & GetBozzeDocSelectCreditDebit(True, "T0.""DocTotal""", "T0.""DocTotalFC""", False)
            sql = sql & "FROM ""ODRF"" T0 "
            sql = sql & "LEFT OUTER JOIN ""OCRD"" T1 ON T0.""CardCode"" = T1.""CardCode"" "
            sql = sql & BOZZEDOC_WHERE & where & groupBy
        Else
            groupBy = " GROUP BY T2.""AcctCode"" "
            sql = "SELECT T2.""AcctCode"" AS ""CodiceBpConto"", "
            sql = sql & GetBozzeDocSelectCreditDebit(True, "T2.""LineTotal""", "T2.""TotalFrgn""", True)
            sql = sql & "FROM ""ODRF"" T0 "
            sql = sql & "INNER JOIN ""DRF1"" T2 ON T0.""DocEntry"" = T2.""DocEntry"" "
            sql = sql & BOZZEDOC_WHERE & where & groupBy
        End If

        Dim rs As SAPbobsCOM.Recordset
        Dim r As DtoMastriniProvvisoriBpConto
        rs = B1Helper.ExecuteQuery(sql)
        While Not rs.EoF
            r = New DtoMastriniProvvisoriBpConto
            r.CodiceBpConto = rs.Fields.Item("CodiceBpConto").Value.ToString
            r.SaldoInizialeDivisaInterna = CDec(rs.Fields.Item("Debit").Value) - CDec(rs.Fields.Item("Credit").Value)
            r.SaldoInizialeDivisaEsterna = CDec(rs.Fields.Item("FCDebit").Value) - CDec(rs.Fields.Item("FCCredit").Value)
            saldi.Add(r)
            rs.MoveNext()
        End While

        For Each bpConto In elencoBpConti
            ' Each code appears at most once here because of the GROUP BY, so FirstOrDefault is
            ' enough, unlike the multi-row sum in SetSaldoApertura.
            r = saldi.FirstOrDefault(Function(d) d.CodiceBpConto = bpConto.CodiceBpConto)
            If Not r Is Nothing Then
                bpConto.SaldoInizialeDivisaInterna += r.SaldoInizialeDivisaInterna
                bpConto.SaldoInizialeDivisaEsterna += r.SaldoInizialeDivisaEsterna
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inclusive from/to range on each active date filter, with field names supplied by the caller;
    ''' used for the draft detail.
    ''' </summary>
    Private Shared Function GetWhereDettaglio(filtri As FiltriOpzioniMastriniProvvisori, nomeCampoDataRegistrazione As String, nomeCampoDataScadenza As String, nomeCampoDataDocumento As String) As String
        Dim where As String = ""

        If filtri.FiltroDataRegistrazione Then
            If filtri.DataRegistrazioneDa.HasValue Then
                where = where & " AND " & nomeCampoDataRegistrazione & " >= '" & filtri.DataRegistrazioneDa.Value.ToSql & "' "
            End If
            If filtri.DataRegistrazioneA.HasValue Then
                where = where & " AND " & nomeCampoDataRegistrazione & " <= '" & filtri.DataRegistrazioneA.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataScadenza Then
            If filtri.DataScadenzaDa.HasValue Then
                where = where & " AND " & nomeCampoDataScadenza & " >= '" & filtri.DataScadenzaDa.Value.ToSql & "' "
            End If
            If filtri.DataScadenzaA.HasValue Then
                where = where & " AND " & nomeCampoDataScadenza & " <= '" & filtri.DataScadenzaA.Value.ToSql & "' "
            End If
        End If

        If filtri.FiltroDataDocumento Then
            If filtri.DataDocumentoDa.HasValue Then
                where = where & " AND " & nomeCampoDataDocumento & " >= '" & filtri.DataDocumentoDa.Value.ToSql & "' "
            End If
            If filtri.DataDocumentoA.HasValue Then
                where = where & " AND " & nomeCampoDataDocumento & " <= '" & filtri.DataDocumentoA.Value.ToSql & "' "
            End If
        End If

        Return where
    End Function

    ''' <summary>
    ''' Draft rows shaped like journal detail. BP mode gives one row per draft header. Account mode
    ''' gives one row per draft line whose account is in Conti, with the draft's CardCode as contra
    ''' and CardName as description. Amounts are not summed, so no GROUP BY is needed.
    ''' </summary>
    Public Shared Function GetMastriniDettaglioBozzeDoc(filtri As FiltriOpzioniMastriniProvvisori, businessPartners As Boolean) As IList(Of DtoMastriniProvvisoriDettaglio)
        Dim sql As String = ""
        Dim where As String = ""
        Dim saldi As List(Of DtoMastriniProvvisoriDettaglio) = New List(Of DtoMastriniProvvisoriDettaglio)

        where = GetWhereDettaglio(filtri, "T0.""DocDate""", "T0.""DocDueDate""", "T0.""TaxDate""")

        Dim r As DtoMastriniProvvisoriDettaglio
        Dim rs As SAPbobsCOM.Recordset

        If businessPartners Then

            where = where & GetWhereBP(filtri, "T1")

            sql = "SELECT 'P' AS [TIPO], 'BD' AS [TipoRegistrazione], T0.[DocDate] AS [RefDate], T0.[DocDueDate] AS [DueDate], T0.[TaxDate], T0.[CardCode] AS [ShortName], T11.[SeriesName], "
            ' TransType carries ObjType, so it is never "-1" and NumeroTransazione comes from the
            ' empty TransId alias.
            sql = sql & "T0.[ObjType] AS [TransType], T0.[DocNum] AS [BaseRef], T0.[DocEntry] AS [CreatedBy], '' AS [TransId], '' AS [Ref1], T0.[NumAtCard] AS [Ref2], "
            sql = sql & "'' AS [Ref3Line], T0.[Comments] AS [LineMemo], '' AS [ContraAct], '' AS [AcctName], '' AS [CardName], "
            sql = sql & GetBozzeDocSelectCreditDebit(False, "T0.[DocTotal]", "T0.[DocTotalFC]", False)
            sql = sql & "FROM [ODRF] T0 "
            sql = sql & "LEFT OUTER JOIN [OCRD] T1 ON T0.[CardCode] = T1.[CardCode] "
            sql = sql & "LEFT OUTER JOIN [NNM1] T11 ON T0.[Series] = T11.[Series] "
            sql = sql & BOZZEDOC_WHERE & where
            sql = sql & " ORDER BY T0.[DocDate], T0.[DocEntry]"

        Else
            ' Same precondition as GetMastriniDettaglio: an empty Conti list makes Substring(2)
            ' throw.
            Dim elencoConti As String = ""
            For i As Integer = 0 To filtri.Conti.Count - 1
                elencoConti = elencoConti & ", '" & Replace(filtri.Conti(i), "'", "''") & "'"
            Next
            where = where & " AND T2.[AcctCode] IN (" & elencoConti.Substring(2) & ")"

            sql = "SELECT 'P' AS [TIPO], 'BD' AS [TipoRegistrazione], T0.[DocDate] AS [RefDate], T0.[DocDueDate] AS [DueDate], T0.[TaxDate], T2.[AcctCode] AS [ShortName], T11.[SeriesName], "
            sql = sql & "T0.[ObjType] AS [TransType], T0.[DocNum] AS [BaseRef], T0.[DocEntry] AS [CreatedBy], '' AS [TransId], '' AS [Ref1], T0.[NumAtCard] AS [Ref2], "
            sql = sql & "'' AS [Ref3Line], T0.[Comments] AS [LineMemo], T0.[CardCode] AS [ContraAct], T0.[CardName] AS [AcctName], T0.[CardName] AS [CardName], "
            sql = sql & GetBozzeDocSelectCreditDebit(False, "T2.[LineTotal]", "T2.[TotalFrgn]", True)
            sql = sql & "FROM [ODRF] T0 "
            sql = sql & "INNER JOIN [DRF1] T2 ON T0.[DocEntry] = T2.[DocEntry] "
            sql = sql & "LEFT OUTER JOIN [NNM1] T11 ON T0.[Series] = T11.[Series] "
            sql = sql & BOZZEDOC_WHERE & where
            sql = sql & " ORDER BY T0.[DocDate], T0.[DocEntry], T2.[AcctCode]"

        End If

        ' Needed because the text mixes bracket quoting with double-quoted pieces from
        ' BOZZEDOC_WHERE and GetBozzeDocSelectCreditDebit.
        sql = sql.ReplaceSquareBracketsToDoubleQuotes

        rs = B1Helper.ExecuteQuery(sql)
        While Not rs.EoF
            r = RecordsetToDtoDettaglio(rs, businessPartners)
            ' A constant "z" key for every draft row; with ordinary string comparison it sorts
            ' after digit-only transaction numbers.
            r.NumeroTransazionePerOrdinamento = "z"
            saldi.Add(r)
            rs.MoveNext()
        End While

        Return saldi
    End Function

    ''' <summary>
    ''' Builds the four amount columns for draft queries. Types 18 and 14 go to Credit and types 13
    ''' and 19 to Debit; other types get 0. The CASE expressions reference T0."ObjType", so the
    ''' draft header must be aliased T0. IncludiSum wraps each CASE in SUM for grouped queries, and
    ''' invertiCreditoDebito swaps the column names. The last column has no trailing comma, so the
    ''' caller appends FROM directly.
    ''' </summary>
    Private Shared Function GetBozzeDocSelectCreditDebit(IncludiSum As Boolean, nomeCampoImporto As String, nomeCampoImportoFC As String, invertiCreditoDebito As Boolean) As String
        Dim sql As String = ""
        Dim baseFunction As String = ""

        Dim nomeColonnaCredit As String = "Credit"
        Dim nomeColonnaDebit As String = "Debit"
        If IncludiSum Then
            baseFunction = "SUM"
        End If

        If invertiCreditoDebito Then
            nomeColonnaCredit = "Debit"
            nomeColonnaDebit = "Credit"
        End If

        sql = sql & baseFunction & "(CASE WHEN T0.""ObjType"" IN ('18', '14') THEN " & nomeCampoImporto & " ELSE 0 END) AS """ & nomeColonnaCredit & """, "
        sql = sql & baseFunction & "(Case When T0.""ObjType"" In ('13', '19') THEN " & nomeCampoImporto & " ELSE 0 END) AS """ & nomeColonnaDebit & """, "
        ' Foreign-currency columns take the "FC" prefix (FCCredit, FCDebit), matching the names
        ' the readers expect.
        sql = sql & baseFunction & "(CASE WHEN T0.""ObjType"" IN ('18', '14') THEN " & nomeCampoImportoFC & " ELSE 0 END) AS ""FC" & nomeColonnaCredit & """, "
        sql = sql & baseFunction & "(CASE WHEN T0.""ObjType"" IN ('13', '19') THEN " & nomeCampoImportoFC & " ELSE 0 END) AS ""FC" & nomeColonnaDebit & """ "

        Return sql

    End Function

End Class
