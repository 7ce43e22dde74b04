' Lists open installments for a bulk payment screen: those of sales invoices on one side, and
' those of purchase invoices and purchase credit notes on the other. Both queries share the same
' filters, taken from a DtoPagamentoMassivoEntrataQuery, and are written with square-bracket
' identifiers that ReplaceSquareBracketsToDoubleQuotes converts before they run. Every row is
' mapped by the same DataReaderToClass, so the purchase query aliases its columns to the names the
' sales query uses. The purchase query wraps its amounts in ABS so that the amounts reaching the
' DTO are non-negative.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi
Imports PRINOFEN.Common.AppFX.Utils

Public Class PagamentoMassivoEntrataDM

    Public Shared Function GetRateAperteFattureVendita(q As DtoPagamentoMassivoEntrataQuery) As IList(Of DtoPagamentoMassivoEntrata)
        Dim result As New List(Of DtoPagamentoMassivoEntrata)

        '---------------------------------------
        ' Costruisce la query sql
        '---------------------------------------
        Dim sql As String = ""

        ' ...costruisce la clausola WHERE
        sql = " AND B.[PaidToDate] < B.[InsTotal] " &
              " AND B.[Status] = 'O'"
        ' The ids are joined with a leading separator that Substring(2) then drops. Example: {5,
        ' 9} builds ", 5, 9", which becomes "5, 9".
        If q.DocEntries.Any() Then
            Dim DocEntries As String = ""
            For Each item As Integer In q.DocEntries
                DocEntries &= ", " & item
            Next

            sql &= " AND A.[DocEntry] IN (" & DocEntries.Substring(2) & ")"
        End If
        ' Both due-date bounds are inclusive, and either one can be given alone.
        If q.DataScadenzaDa.HasValue Then sql &= " AND B.[DueDate] >= '" & q.DataScadenzaDa.Value.ToSql() & "' "
        If q.DataScadenzaA.HasValue Then sql &= " AND B.[DueDate] <= '" & q.DataScadenzaA.Value.ToSql() & "' "
        If q.ModalitaPagamento <> "" Then sql &= " AND A.[PeyMethod] = '" & Replace(q.ModalitaPagamento, "'", "''") & "' "
        If q.IdCondizionePagamento.HasValue Then sql &= " AND A.[GroupNum] = '" & q.IdCondizionePagamento.Value & "' "
        If q.CardCode <> "" Then sql &= " AND A.[CardCode] = '" & Replace(q.CardCode, "'", "''") & "'"
        If q.IdFiliale.HasValue Then sql &= " AND A.[BPLId] = " & q.IdFiliale.Value
        ' This pair of conditions is always added, which keeps only incoming payment methods whose
        ' BankTransf is 'T'.
        sql &= " AND D.[Type] = 'I'" &
               " AND D.[BankTransf] = 'T'"
        ' Every condition starts with " AND " (five characters), and the open-status conditions
        ' are always present, so Substring(5) turns the leading " AND " into a valid WHERE clause.
        If sql.Length > 0 Then sql = "WHERE " & sql.Substring(5)

        ' INV6 gives one row per invoice installment, OCTG gives the payment-terms name and OPYM
        ' the payment method. DSC1 and JDT1 are left joins, so an invoice without a bank account
        ' or a matching journal line is still listed, with nulls in those columns.
        Dim SelectSql As String =
            "SELECT" &
            " A.[ObjType]," &
            " A.[CardCode]," &
            " A.[CardName]," &
            " A.[DocEntry]," &
            " A.[DocNum]," &
            " A.[NumAtCard]," &
            " A.[DocDate]," &
            " A.[TaxDate]," &
            " A.[DocTotal]," &
            " A.[PaidToDate] AS [DocPaidToDate]," &
            " A.[Installmnt]," &
            " A.[PayBlock]," &
            " A.[PeyMethod]," &
            " A.[DocCur]," &
            " A.[BPLId]," &
            " A.[Project]," &
            " B.[InstlmntID]," &
            " B.[InsTotal]," &
            " B.[DueDate]," &
            " B.[PaidToDate]," &
            " A.[PayBlock]," &
            " A.[PeyMethod]," &
            " A.[DocCur]," &
            " C.[PymntGroup]," &
            " E.[GLAccount]," &
            " F.[ProfitCode]," &
            " F.[OcrCode2]," &
            " F.[OcrCode3]," &
            " F.[OcrCode4]," &
            " F.[OcrCode5]" &
            " FROM [OINV] A" &
            " INNER JOIN [INV6] B ON A.[DocEntry] = B.[DocEntry]" &
            " INNER JOIN [OCTG] C ON A.[GroupNum] = C.[GroupNum]" &
            " INNER JOIN [OPYM] D ON A.[PeyMethod] = D.[PayMethCod]" &
            " LEFT OUTER JOIN [DSC1] E ON D.[BnkActKey] = E.[AbsEntry]" &
            " LEFT OUTER JOIN [JDT1] F ON F.[TransType] = B.[ObjType] AND F.[CreatedBy] = B.[DocEntry] AND F.[SourceLine] = B.[InstlmntID]"


        ' Results are sorted by installment due date, then by document, so installments of the
        ' same invoice stay in due-date order.
        sql = SelectSql & " " & sql & " ORDER BY B.[DueDate], A.[DocEntry]"

        '---------------------------------------

        Dim r As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql.ReplaceSquareBracketsToDoubleQuotes())
        ' The recordset is released in Finally, even if mapping a row throws.
        Try
            While r.EoF = False
                result.Add(DataReaderToClass(r))
                r.MoveNext()
            End While
        Finally
            ComUtils.Release(r)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Converts one installment row into a DTO, computing the remaining amounts from the totals and
    ''' the paid amounts.
    ''' </summary>
    Private Shared Function DataReaderToClass(r As SAPbobsCOM.Recordset) As DtoPagamentoMassivoEntrata
        Dim result As New DtoPagamentoMassivoEntrata
        With r.Fields

            ' A fresh GUID is created for each row, so the same installment gets a different IdDto
            ' on every call.
            result.IdDto = Guid.NewGuid().ToString

            result.TipoOggetto = ServiziDocumento.CastStringToObjectType(.Item("ObjType").Value)

            result.CardCode = .Item("CardCode").Value
            result.CardName = .Item("CardName").Value

            result.DocEntry = .Item("DocEntry").Value
            result.NumDoc = .Item("DocNum").Value
            result.DataDoc = .Item("TaxDate").Value
            result.TotDoc = .Item("DocTotal").Value
            ' Example: a document total of 1000 with 400 already paid leaves a remainder of 600.
            result.ResiduoDoc = CDbl(.Item("DocTotal").Value) - CDbl(.Item("DocPaidToDate").Value)

            result.NumRata = .Item("InstlmntID").Value
            result.NumRate = .Item("Installmnt").Value
            result.ImportoRata = .Item("InsTotal").Value
            result.ScadenzaRata = .Item("DueDate").Value
            ' The installment remainder works the same way, using the installment's own total and
            ' paid amount.
            result.ResiduoRata = CDbl(.Item("InsTotal").Value) - CDbl(.Item("PaidToDate").Value)
            ' The amount to pay starts at zero and is left for the caller to fill in.
            result.ImportoPagamento = 0

            result.PagamentoBloccato = IIf(CStr(.Item("PayBlock").Value) = "Y", True, False)
            result.ModalitaPagamento = .Item("PeyMethod").Value
            result.Divisa = .Item("DocCur").Value
            result.CondizionePagamento = .Item("PymntGroup").Value

            ' GLAccount comes from the left join on DSC1 and is DBNull when the payment method has
            ' no bank account, so it is mapped to an empty string.
            If IsDBNull(.Item("GLAccount").Value) Then
                result.CodiceContoBanca = ""
            Else
                result.CodiceContoBanca = .Item("GLAccount").Value
            End If

            ' IdFiliale is set only when BPLId is not null; otherwise it keeps its default.
            Select Case .Item("BPLId").IsNull
                Case SAPbobsCOM.BoYesNoEnum.tNO
                    result.IdFiliale = .Item("BPLId").Value
            End Select

            result.CodiceProgetto = .Item("Project").Value

            ' The distribution rule codes come from the left join on JDT1, matched on transaction
            ' type, creating document and installment line.
            result.CodiceRegolaDistribuzione1 = .Item("ProfitCode").Value
            result.CodiceRegolaDistribuzione2 = .Item("OcrCode2").Value
            result.CodiceRegolaDistribuzione3 = .Item("OcrCode3").Value
            result.CodiceRegolaDistribuzione4 = .Item("OcrCode4").Value
            result.CodiceRegolaDistribuzione5 = .Item("OcrCode5").Value

        End With
        Return result
    End Function

    ''' <summary>
    ''' Returns open installments of both purchase invoices and purchase credit notes, mapped with
    ''' the same DataReaderToClass as the sales query.
    ''' </summary>
    Public Shared Function GetRateAperteDocumentiAcquisto(q As DtoPagamentoMassivoEntrataQuery) As IList(Of DtoPagamentoMassivoEntrata)
        Dim result As New List(Of DtoPagamentoMassivoEntrata)

        '---------------------------------------
        ' Costruisce la query sql
        '---------------------------------------
        Dim sql As String = ""

        ' ...costruisce la clausola WHERE
        sql = " AND ABS(B.[PaidToDate]) < ABS(B.[InsTotal])" &
              " AND B.[Status] = 'O'"
        ' Document ids are rejected before any SQL is built, so this query cannot be narrowed by
        ' DocEntry.
        If q.DocEntries.Any() Then
            Throw New NotSupportedException("Parametro 'DocEntries' non supportato per documenti di acquisto.")
        End If
        If q.DataScadenzaDa.HasValue Then sql &= " AND B.[DueDate] >= '" & q.DataScadenzaDa.Value.ToSql() & "' "
        If q.DataScadenzaA.HasValue Then sql &= " AND B.[DueDate] <= '" & q.DataScadenzaA.Value.ToSql() & "' "
        If q.ModalitaPagamento <> "" Then sql &= " AND A.[PeyMethod] = '" & Replace(q.ModalitaPagamento, "'", "''") & "' "
        If q.IdCondizionePagamento.HasValue Then sql &= " AND A.[GroupNum] = '" & q.IdCondizionePagamento.Value & "' "
        If q.CardCode <> "" Then sql &= " AND A.[CardCode] = '" & Replace(q.CardCode, "'", "''") & "'"
        If q.IdFiliale.HasValue Then sql &= " AND A.[BPLId] = " & q.IdFiliale.Value
        ' Unlike the sales query, there is no filter on D.[Type]; only the BankTransf condition
        ' applies.
        sql &= " AND D.[BankTransf] = 'T'" ' Nota: Non sembra esserci differenza tra le tabelle OINV e OPCH ma... per sicurezza...

        ' The ABS wrappers make the amounts non-negative, and the aliases keep the column names
        ' that DataReaderToClass reads. The trailing space lets a WHERE clause follow directly.
        Dim subSelectSqlTemplate As String =
            "SELECT" &
            " A.[ObjType]," &
            " A.[CardCode]," &
            " A.[CardName]," &
            " A.[DocEntry]," &
            " A.[DocNum]," &
            " A.[NumAtCard]," &
            " A.[DocDate]," &
            " A.[TaxDate]," &
            " ABS(A.[DocTotal]) AS [DocTotal]," &
            " ABS(A.[PaidToDate]) AS [DocPaidToDate]," &
            " A.[Installmnt]," &
            " A.[PayBlock]," &
            " A.[PeyMethod]," &
            " A.[DocCur]," &
            " A.[BPLId]," &
            " A.[Project]," &
            " B.[InstlmntID]," &
            " ABS(B.[InsTotal]) AS [InsTotal]," &
            " B.[DueDate]," &
            " ABS(B.[PaidToDate]) AS [PaidToDate]," &
            " C.[PymntGroup]," &
            " E.[GLAccount]," &
            " F.[ProfitCode]," &
            " F.[OcrCode2]," &
            " F.[OcrCode3]," &
            " F.[OcrCode4]," &
            " F.[OcrCode5]" &
            " FROM [OPCH] A" &
            " INNER JOIN [PCH6] B ON A.[DocEntry] = B.[DocEntry]" &
            " INNER JOIN [OCTG] C ON A.[GroupNum] = C.[GroupNum]" &
            " INNER JOIN [OPYM] D ON A.[PeyMethod] = D.[PayMethCod]" &
            " LEFT OUTER JOIN [DSC1] E ON D.[BnkActKey] = E.[AbsEntry]" &
            " LEFT OUTER JOIN [JDT1] F ON F.[TransType] = B.[ObjType] AND F.[CreatedBy] = B.[DocEntry] AND F.[SourceLine] = B.[InstlmntID] "

        ' The invoice branch keeps only installments with a negative InsTotal. The shared
        ' conditions start with " AND", so they chain directly after this first condition.
        Dim sWhereFatture As String = "WHERE B.[InsTotal] < 0 " &
              sql
        Dim sSelectSqlOPCH As String = subSelectSqlTemplate & sWhereFatture

        ' The credit-note branch keeps the installments with InsTotal of zero or more.
        Dim sWhereNotaDiCredito As String = "WHERE B.[InsTotal] >= 0 " &
              sql
        ' The credit-note query reuses the template by swapping its two table names, which relies
        ' on "[OPCH]" and "[PCH6]" appearing only as those table references.
        Dim sSelectSqlORPC As String = subSelectSqlTemplate.Replace("[OPCH]", "[ORPC]").Replace("[PCH6]", "[RPC6]") & sWhereNotaDiCredito

        ' UNION ALL keeps every row from both branches, and the final ORDER BY sorts the combined
        ' result by due date and document.
        Dim sql2 As String = sSelectSqlOPCH & vbCrLf &
            "UNION ALL" & vbCrLf &
            sSelectSqlORPC & vbCrLf
        sql2 &= "ORDER BY B.[DueDate], A.[DocEntry]"

        '---------------------------------------

        Dim r As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql2.ReplaceSquareBracketsToDoubleQuotes())
        ' The recordset is released in Finally, so it is freed even when a row fails to map.
        Try
            While r.EoF = False
                result.Add(DataReaderToClass(r))
                r.MoveNext()
            End While
        Finally
            ComUtils.Release(r)
        End Try

        Return result
    End Function

End Class
