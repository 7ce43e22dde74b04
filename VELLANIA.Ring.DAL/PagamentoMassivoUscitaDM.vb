' Loads payment installments from SAP Business One documents as DTOs for mass payments. Each
' public method builds a filtered SQL query, runs it through B1Helper and passes every row to
' DataReaderToClass. That mapper is shared, so both queries must return the same column aliases.
' GetFattureAcquisto reads purchase invoices. GetDocumentiVendita combines sales invoices and
' credit notes in one UNION ALL, returns absolute amounts, and then drops rows that carry a
' withholding tax.
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL

Public Class PagamentoMassivoUscitaDM

    ''' <summary>
    ''' Returns one DTO per installment of a purchase invoice (OPCH header joined to its PCH6
    ''' installments), with the payment-list link and journal distribution codes. Every parameter
    ''' that is null, empty or false leaves its filter out.
    ''' </summary>
    Public Shared Function GetFattureAcquisto(ByVal dataScadenzaDa As Date?, ByVal dataScadenzaA As Date?,
                                              ByVal metodoPagamento As String, ByVal cardCode As String, ByVal idDistinta As String,
                                              ByVal ordinamentoPerFornitore As Boolean, ByVal idFiliale As Integer?,
                                              ByVal includiPagamentiBloccati As Boolean, ByVal includiDivisaEstera As Boolean,
                                              ByVal soloRateAperte As Boolean, ByVal docEntry As Integer?, ByVal idGruppoBP As Integer?) As IList(Of BO.DtoPagamentoMassivoUscita)
        Dim list As New List(Of BO.DtoPagamentoMassivoUscita)

        'filtri
        Dim strFilterDistinte As String = ""
        Dim strFilter As String = ""

        If soloRateAperte = True Then
            strFilter = " AND B.[PaidToDate] < B.[InsTotal] AND B.[Status] = 'O'"
        End If

        If dataScadenzaDa.HasValue = True Then
            strFilter += " AND B.[DueDate] >= '" & dataScadenzaDa.Value.ToSql & "' "
        End If
        If dataScadenzaA.HasValue = True Then
            strFilter += " AND B.[DueDate] <= '" & dataScadenzaA.Value.ToSql & "' "
        End If
        If metodoPagamento <> "" Then 'metodo di pagamento
            strFilter += " AND A.[PeyMethod] = '" & metodoPagamento.Replace("'", "''") & "' "
        End If
        If cardCode <> "" Then
            strFilter += " AND A.[CardCode] = '" & cardCode.Replace("'", "''") & "'"
        End If
        If String.IsNullOrWhiteSpace(idDistinta) = False Then
            ' The code is left-padded to eight characters before matching, so "123" becomes
            ' "00000123"; a longer code is left unchanged. A WHERE condition on D makes the left
            ' join act as an inner join, so only installments in that list are returned.
            strFilter += " AND D.[Code] = '" & idDistinta.PadLeft(8, "0"c).Replace("'", "''") & "'"
            'la ricerca in questo caso arriva direttamente dal service non da search_estesa : vale solo per la queryU
            'quindi qui mi assicuro che cerchi solo distinte di pagamento
            strFilter += " AND D.[U_TipoPag] = 'U'"
        Else
            ' This condition sits inside the outer join. An installment linked only to closed
            ' lists is still returned, but with an empty IdDistinta and an ImportoDistinta of 0
            ' from the COALESCE calls.
            strFilterDistinte = " AND D.[U_Chiusa] = 'N' "
        End If
        If idFiliale.HasValue = True Then
            strFilter += " AND A.[BPLId] = " & idFiliale.Value
        End If
        If includiPagamentiBloccati = False Then
            strFilter += " AND A.[PayBlock] = 'N'"
        End If
        If includiDivisaEstera = False Then
            strFilter += String.Format(" AND A.[DocCur] = '{0}'", Common.Context.B1Params.DivisaLocale)
        End If
        If docEntry.HasValue = True Then
            strFilter += " AND A.[DocEntry] = " & docEntry.Value
        End If
        If idGruppoBP.HasValue = True Then
            strFilter += " AND G.[GroupCode] = " & idGruppoBP.Value
        End If

        If strFilter.Length > 0 Then
            ' Removes the leading " AND " (five characters), e.g. " AND A.[PayBlock] = 'N'"
            ' becomes "WHERE A.[PayBlock] = 'N'". When no filter is set, the query has no WHERE
            ' clause.
            strFilter = "WHERE " & strFilter.Substring(5)
        End If

        ' RitAcc adds up the document's category 'P' withholding lines and is NULL when there are
        ' none, which DataReaderToClass reads as "no withholding". The C/D pair is a nested join:
        ' a C row counts only together with its D header. The inner join to OCRD drops documents
        ' whose CardCode has no business partner row.
        Dim sql As String = "SELECT A.[ObjType], A.[CardCode], A.[CardName], A.[DocEntry], A.[DocNum], A.[NumAtCard], A.[DocDate], A.[TaxDate], A.[DocTotal], A.[PaidToDate] AS [PaidToDateDoc], A.[Installmnt], A.[PayBlock], A.[PeyMethod], A.[DocCur], A.[Project], A.[Comments], H.[Code] AS [CIG], I.[Code] AS [CUP], B.[InstlmntID], B.[InsTotal], B.[DueDate], B.[PaidToDate] AS [PaidToDateRata], B.[InstPrcnt], B.[WTApplied], COALESCE(C.[U_IdDistinta], '') AS [IdDistinta], COALESCE(C.[U_Importo], 0) AS [ImportoDistinta], COALESCE(C.[Code], '') AS [IdRataDistinta], A.[BPLId], E.[PayBlock] AS [MotivoPagBlo], (SELECT SUM(RA.[WTAmnt]) FROM [PCH5] RA WHERE RA.[AbsEntry] = A.[DocEntry] AND RA.[Category] = 'P') AS [RitAcc], F.[ProfitCode], F.[OcrCode2], F.[OcrCode3], F.[OcrCode4], F.[OcrCode5], G.[DflIBAN] FROM [OPCH] A INNER JOIN [PCH6] B ON A.[DocEntry] = B.[DocEntry] LEFT OUTER JOIN [OPYB] E ON A.[PayBlckRef] = E.[AbsEntry] LEFT OUTER JOIN [@BRABENEX_RINGDISPMDE] C      INNER JOIN [@BRABENEX_RINGDISPMTE] D ON D.[Code] = C.[U_IdDistinta] ON B.[ObjType] = C.[U_ObjType] AND B.[DocEntry] = C.[U_DocEntry] AND B.[InstlmntID] = C.[U_InstallmentId] "
        sql += strFilterDistinte
        'posso fare una left perche tanto c è solo una riga per entry, installmnd...
        sql += "LEFT OUTER JOIN [JDT1] F ON F.[TransType] = B.[ObjType] AND F.[CreatedBy] = B.[DocEntry] AND F.[SourceLine] = B.[InstlmntID] INNER JOIN [OCRD] G ON A.[CardCode] = G.[CardCode] LEFT OUTER JOIN [OCIG] H ON H.[AbsEntry] = A.[CIG] LEFT OUTER JOIN [OCUP] I ON I.[AbsEntry] = A.[CUP] "
        sql += strFilter

        Dim sqlSort As String
        ' DocEntry is the second sort key, so installments of the same document stay together
        ' within a supplier name or a due date.
        If ordinamentoPerFornitore = True Then
            sqlSort = " ORDER BY A.[CardName], A.[DocEntry]"
        Else
            sqlSort = " ORDER BY B.[DueDate], A.[DocEntry]"
        End If

        ' The query uses bracketed identifiers and is passed through
        ' ReplaceSquareBracketsToDoubleQuotes before it runs.
        Dim r As Recordset = B1Helper.ExecuteQuery((sql + sqlSort).ReplaceSquareBracketsToDoubleQuotes)
        While r.EoF = False
            list.Add(DataReaderToClass(r))
            r.MoveNext()
        End While

        Return list

    End Function
    ''' <summary>
    ''' Maps the current row of the recordset without moving the cursor; the caller calls MoveNext.
    ''' Column names here must match the aliases in both SELECT lists.
    ''' </summary>
    Private Shared Function DataReaderToClass(ByVal r As Recordset) As BO.DtoPagamentoMassivoUscita
        Dim item As New BO.DtoPagamentoMassivoUscita
        Dim f As Fields = r.Fields

        ' A new GUID on each call, so the same installment gets a different IdDto each time the
        ' query runs.
        item.IdDto = Guid.NewGuid.ToString()

        item.TipoOggetto = Common.Servizi.ServiziDocumento.CastStringToObjectType(f.Item("ObjType").Value)
        item.CardCode = f.Item("CardCode").Value.ToString
        item.CardName = f.Item("CardName").Value.ToString
        item.DocEntry = f.Item("DocEntry").Value
        item.NumDoc = f.Item("DocNum").Value
        item.NumeroRiferimento = f.Item("NumAtCard").Value.ToString
        item.DataReg = f.Item("DocDate").Value
        item.DataDoc = f.Item("TaxDate").Value
        item.TotDoc = f.Item("DocTotal").Value
        ' Document balance, e.g. DocTotal 1000 minus PaidToDateDoc 400 gives 600.
        item.ResiduoDoc = f.Item("DocTotal").Value - f.Item("PaidToDateDoc").Value
        item.NumRata = f.Item("InstlmntID").Value
        item.NumRate = f.Item("Installmnt").Value
        item.ScadenzaRata = f.Item("DueDate").Value
        item.ImportoRata = f.Item("InsTotal").Value
        item.ImportoPagatoRata = f.Item("PaidToDateRata").Value
        ' The amount to pay starts at zero for every row and is not taken from the database.
        item.ImportoPagamento = 0
        item.PagamentoBloccato = IIf(f.Item("PayBlock").Value.ToString = "Y", True, False)
        item.MotivoBloccoPagamento = f.Item("MotivoPagBlo").Value
        item.MetodoPagamento = f.Item("PeyMethod").Value.ToString
        item.Divisa = f.Item("DocCur").Value.ToString
        item.IdDistinta = f.Item("IdDistinta").Value.ToString
        item.ImportoDistinta = f.Item("ImportoDistinta").Value
        item.IdRataDistinta = f.Item("IdRataDistinta").Value.ToString
        ' IdFiliale is set only when BPLId is not NULL; otherwise it keeps the DTO's default.
        If f.Item("BPLId").IsNull = SAPbobsCOM.BoYesNoEnum.tNO Then
            item.IdFiliale = f.Item("BPLId").Value
        End If
        Dim ritenutaAccontoPagamento As Object = f.Item("RitAcc").Value
        ' A NULL RitAcc means the subquery found no withholding lines. If lines exist but add up
        ' to zero, the flag is still True and the total is 0.
        If f.Item("RitAcc").IsNull = SAPbobsCOM.BoYesNoEnum.tYES Then
            item.CategoriaRitenutaAccontoPagamento = False
        Else
            item.CategoriaRitenutaAccontoPagamento = True
            item.ImportoTotaleRitenutaAcconto = ritenutaAccontoPagamento
        End If
        item.PercentualeRata = f.Item("InstPrcnt").Value
        item.ImportoPagatoRitenutaAccontoRata = f.Item("WTApplied").Value
        ' Amount decimals come from B1Params.DecimaliImporti. These two derived values are
        ' computed on the item only after the installment percentage and withholding fields above
        ' are filled.
        item.ImportoRitenutaAccontoRata = item.CalcolaImportoRitenutaAccontoRata(Common.Context.B1Params.DecimaliImporti)
        item.ResiduoRata = item.CalcolaResiduoRata
        item.CodiceProgetto = f.Item("Project").Value
        item.CodiceRegolaDistribuzione1 = f.Item("ProfitCode").Value
        item.CodiceRegolaDistribuzione2 = f.Item("OcrCode2").Value
        item.CodiceRegolaDistribuzione3 = f.Item("OcrCode3").Value
        item.CodiceRegolaDistribuzione4 = f.Item("OcrCode4").Value
        item.CodiceRegolaDistribuzione5 = f.Item("OcrCode5").Value
        item.Osservazioni = f.Item("Comments").Value
        ' True whenever the business partner has a non-blank default IBAN.
        item.IbanBpPresente = Not String.IsNullOrWhiteSpace(f.Item("DflIBAN").Value)
        item.CIG = f.Item("CIG").Value
        item.CUP = f.Item("CUP").Value

        Return item
    End Function

    ''' <summary>
    ''' Sales version of GetFattureAcquisto with the same filters except docEntry. Amounts are
    ''' returned as absolute values so that invoices and credit notes can share the DTO and the
    ''' mapper.
    ''' </summary>
    Public Shared Function GetDocumentiVendita(ByVal dataScadenzaDa As Date?, ByVal dataScadenzaA As Date?,
                                              ByVal metodoPagamento As String, ByVal cardCode As String, ByVal idDistinta As String,
                                              ByVal ordinamentoPerRagioneSociale As Boolean, ByVal idFiliale? As Integer,
                                              ByVal includiPagamentiBloccati As Boolean, ByVal includiDivisaEstera As Boolean,
                                              ByVal soloRateAperte As Boolean, ByVal idGruppoBP? As Integer) As IList(Of BO.DtoPagamentoMassivoUscita)
        Dim list As New List(Of BO.DtoPagamentoMassivoUscita)

        'filtri
        Dim strFilterDistinte As String = ""
        Dim strFilter As String = ""

        If soloRateAperte = True Then
            ' Comparing absolute values makes the open check work whatever the sign, e.g.
            ' PaidToDate -50 against InsTotal -100 gives 50 < 100, so the installment counts as
            ' open.
            strFilter = " AND ABS(B.[PaidToDate]) < ABS(B.[InsTotal]) AND B.[Status] = 'O'"
        End If

        If dataScadenzaDa.HasValue = True Then
            strFilter += " AND B.[DueDate] >= '" & dataScadenzaDa.Value.ToSql & "' "
        End If
        If dataScadenzaA.HasValue = True Then
            strFilter += " AND B.[DueDate] <= '" & dataScadenzaA.Value.ToSql & "' "
        End If
        If metodoPagamento <> "" Then 'metodo di pagamento
            strFilter += " AND A.[PeyMethod] = '" & metodoPagamento.Replace("'", "''") & "' "
        End If
        If cardCode <> "" Then
            strFilter += " AND A.[CardCode] = '" & cardCode.Replace("'", "''") & "'"
        End If
        If String.IsNullOrWhiteSpace(idDistinta) = False Then
            strFilter += " AND D.[Code] = '" & idDistinta.PadLeft(8, "0"c).Replace("'", "''") & "'"
            'la ricerca in questo caso arriva direttamente dal service non da search_estesa : vale solo per la queryU
            'quindi qui mi assicuro che cerchi solo distinte di pagamento
            strFilter += " AND D.[U_TipoPag] = 'U'"
        Else
            strFilterDistinte = " AND D.[U_Chiusa] = 'N' "
        End If
        If idFiliale.HasValue = True Then
            strFilter += " AND A.[BPLId] = " & idFiliale.Value
        End If
        If includiPagamentiBloccati = False Then
            strFilter += " AND A.[PayBlock] = 'N'"
        End If
        If includiDivisaEstera = False Then
            strFilter += String.Format(" AND A.[DocCur] = '{0}'", Common.Context.B1Params.DivisaLocale)
        End If
        If idGruppoBP.HasValue = True Then
            strFilter += " AND G.[GroupCode] = " & idGruppoBP.Value
        End If

        ' ABS on every amount column, including the withholding sum, makes the values the mapper
        ' receives non-negative. The journal join and the business partner join match those in the
        ' purchase query.
        Dim sqlBase As String = "SELECT A.[ObjType], A.[CardCode], A.[CardName], A.[DocEntry], A.[DocNum], A.[NumAtCard], A.[DocDate], A.[TaxDate], ABS(A.[DocTotal]) AS [DocTotal], ABS(A.[PaidToDate]) AS [PaidToDateDoc], A.[Installmnt], A.[PayBlock], A.[PeyMethod], A.[DocCur], A.[Project], A.[Comments], H.[Code] AS [CIG], I.[Code] AS [CUP], B.[InstlmntID], ABS(B.[InsTotal]) AS [InsTotal], B.[DueDate], ABS(B.[PaidToDate]) AS [PaidToDateRata], B.[InstPrcnt], ABS(B.[WTApplied]) AS [WTApplied], COALESCE(C.[U_IdDistinta], '') AS [IdDistinta], COALESCE(C.[U_Importo], 0) AS [ImportoDistinta], COALESCE(C.[Code], '') AS [IdRataDistinta], A.[BPLId], E.[PayBlock] AS [MotivoPagBlo], ABS((SELECT SUM(RA.[WTAmnt]) FROM [INV5] RA WHERE RA.[AbsEntry] = A.[DocEntry] AND RA.[Category] = 'P')) AS [RitAcc], F.[ProfitCode], F.[OcrCode2], F.[OcrCode3], F.[OcrCode4], F.[OcrCode5], G.[DflIBAN] FROM [OINV] A INNER JOIN [INV6] B ON A.[DocEntry] = B.[DocEntry] LEFT OUTER JOIN [OPYB] E ON A.[PayBlckRef] = E.[AbsEntry] LEFT OUTER JOIN [@BRABENEX_RINGDISPMDE] C      INNER JOIN [@BRABENEX_RINGDISPMTE] D ON D.[Code] = C.[U_IdDistinta] ON B.[ObjType] = C.[U_ObjType] AND B.[DocEntry] = C.[U_DocEntry] AND B.[InstlmntID] = C.[U_InstallmentId] "
        sqlBase += strFilterDistinte
        'posso fare una left perche tanto c è solo una riga per entry, installmnd...
        sqlBase += "LEFT OUTER JOIN [JDT1] F ON F.[TransType] = B.[ObjType] AND F.[CreatedBy] = B.[DocEntry] AND F.[SourceLine] = B.[InstlmntID] INNER JOIN [OCRD] G ON A.[CardCode] = G.[CardCode] LEFT OUTER JOIN [OCIG] H ON H.[AbsEntry] = A.[CIG] LEFT OUTER JOIN [OCUP] I ON I.[AbsEntry] = A.[CUP] "

        Dim sqlSort As String

        'fatture ---------------------------------------------------------
        Dim sqlWhereFatture As String = "WHERE B.[InsTotal] < 0 " & strFilter
        Dim sqlFatture As String = sqlBase & sqlWhereFatture

        'resi
        Dim sqlWhereResi As String = "WHERE B.[InsTotal] >= 0 " & strFilter
        ' The credit note query is the same text with every invoice table name replaced, including
        ' the one in the withholding subquery. The aliases A and B stay the same, so the shared
        ' filters and the sort work on both halves.
        Dim sqlResi As String = sqlBase.Replace("[OINV]", "[ORIN]").Replace("[INV6]", "[RIN6]").Replace("[INV5]", "[RIN5]") & sqlWhereResi

        ' UNION ALL keeps every row from both halves. The ORDER BY is appended once, after the
        ' second half, so it sorts the combined result.
        Dim sql As String = sqlFatture & vbCrLf & "UNION ALL" & vbCrLf & sqlResi & vbCrLf
        '---------------------------------------------------------------

        If ordinamentoPerRagioneSociale = True Then
            sqlSort = " ORDER BY A.[CardName], A.[DocEntry]"
        Else
            sqlSort = " ORDER BY B.[DueDate], A.[DocEntry]"
        End If

        Dim r As Recordset = B1Helper.ExecuteQuery((sql + sqlSort).ReplaceSquareBracketsToDoubleQuotes)
        While r.EoF = False
            list.Add(DataReaderToClass(r))
            r.MoveNext()
        End While

        'Togliamo dal risultato tutte le fatture che hanno ritenuta d'acconto poiche nella query WFP gia 
        'vengono generate in corrispondenza della vendita
        Return list.Where(Function(d) d.CategoriaRitenutaAccontoPagamento = False).ToList()
    End Function

End Class
