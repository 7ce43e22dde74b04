' Builds and runs SQL reports over purchase invoice lines (PCH1/OPCH) and purchase credit note
' lines (RPC1/ORPC) that carry a leasing contract, and turns the recordsets into DTO lists. Each
' method assembles one WHERE fragment and repeats it in both halves of a UNION ALL. It then
' converts bracketed identifiers to double quotes and runs the text through B1Helper.ExecuteQuery.
' Any failure is wrapped in a LastSqlException that carries the SQL. Credit notes count against
' invoices: the first two methods negate them inside the query and the third flips the sign after
' reading, so totals net out.
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO

Public Class ProspettoLeasingDM

    ''' <summary>
    ''' Returns one row per contract, or per contract and year when splitAnno is set, with the net
    ''' instalment amount and the number of distinct documents. An empty contract list yields an
    ''' empty result, and data, when given, caps the document date.
    ''' </summary>
    Public Shared Function GetProspettoLeasing(elencoContratti As IEnumerable(Of String), data As Date?, splitAnno As Boolean) As IList(Of DtoProspettoLeasing)

        Dim sql As String
        Dim filtroQuery As String
        Dim clause As String
        Dim r As SAPbobsCOM.Recordset
        Dim elenco As New List(Of DtoProspettoLeasing)
        Dim riga As DtoProspettoLeasing

        ' Only lines marked for inclusion that carry a non-blank contract number are considered,
        ' and the same fragment is appended to both the invoice and the credit note SELECT.
        filtroQuery = " WHERE A.[U_BRABENEX_IncLeasing] = 'Y' AND A.[U_BRABENEX_ConLeasing] IS NOT NULL AND A.[U_BRABENEX_ConLeasing] <> ''"
        If elencoContratti.Any Then
            clause = ""
            For Each c As String In elencoContratti
                ' Each contract is quoted with embedded apostrophes doubled, so A'B becomes
                ' 'A''B'. Every item is prefixed with ", " and Substring(2) drops the first
                ' prefix, giving 'C1', 'C2' for two contracts.
                clause &= ", '" & Replace(c, "'", "''") & "'"
            Next
            filtroQuery &= " AND A.[U_BRABENEX_ConLeasing] IN (" & clause.Substring(2) & ")"
        Else
            ' With no contracts, the always-false condition makes the query return nothing rather
            ' than every contract.
            filtroQuery &= " AND 1 = 0"
        End If

        If data.HasValue Then
            filtroQuery &= " AND B.[DocDate] <= '" & data.Value.ToSql & "'"
        End If

        ' COUNT(DISTINCT IDDOC) counts documents, not lines, because IDDOC joins ObjType and
        ' DocEntry, so several lines of one invoice count once.
        sql = "SELECT [U_BRABENEX_ConLeasing], SUM([Importo]) AS [ImportoCanoniAnno], COUNT(DISTINCT [IDDOC]) AS [Conta] "
        If splitAnno Then sql &= ", [Anno]"
        ' The inner query yields one row per line with the amount LineTotal + VatSum - DedVatSum.
        ' For example, 100 net with 22 VAT all deductible gives 100, and 100 net with 22 VAT none
        ' deductible gives 122.
        sql &= " FROM ( "
        'fatture
        sql &= "SELECT A.[U_BRABENEX_ConLeasing], YEAR(B.[DocDate]) AS [Anno], (A.[LineTotal] + A.[VatSum] - A.[DedVatSum]) AS [Importo], CONCAT(B.[ObjType], B.[DocEntry]) AS [IDDOC] "
        sql &= " FROM [PCH1] A INNER JOIN [OPCH] B ON A.[DocEntry] = B.[DocEntry] "
        sql &= filtroQuery
        sql &= vbCrLf & "UNION ALL" & vbCrLf
        ' Credit note lines use the same formula negated, so a 122 invoice and a 122 credit note
        ' on one contract sum to 0.
        sql &= "SELECT A.[U_BRABENEX_ConLeasing], YEAR(B.[DocDate]) AS [Anno], -1 * (A.[LineTotal] + A.[VatSum] - A.[DedVatSum]) AS [Importo], CONCAT(B.[ObjType], B.[DocEntry]) AS [IDDOC] "
        sql &= " FROM [RPC1] A INNER JOIN [ORPC] B ON A.[DocEntry] = B.[DocEntry] "
        sql &= filtroQuery
        sql &= ") X GROUP BY [U_BRABENEX_ConLeasing]"
        ' The year is added to the select list and to the GROUP BY only when splitAnno is set, and
        ' the two must stay in step or the query has an ungrouped column.
        If splitAnno Then sql &= ", [Anno]"
        sql = sql.ReplaceSquareBracketsToDoubleQuotes

        Try
            r = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try
        While Not r.EoF
            riga = New DtoProspettoLeasing
            riga.NumeroContratto = CStr(r.Fields.Item("U_BRABENEX_ConLeasing").Value)
            ' Anno is read only when splitAnno is set, because the column is absent otherwise.
            If splitAnno Then riga.Anno = CInt(r.Fields.Item("Anno").Value)
            riga.ImportoCanoniAnno = CDec(r.Fields.Item("ImportoCanoniAnno").Value)
            riga.NumeroDocumenti = CInt(r.Fields.Item("Conta").Value)
            elenco.Add(riga)
            r.MoveNext()
        End While

        Return elenco
    End Function


    ''' <summary>
    ''' Counts document lines per contract and year: each invoice line adds 1 and each credit note
    ''' line subtracts 1, so 3 invoice lines and 1 credit note line in one year give 2. Unlike
    ''' GetProspettoLeasing, an empty contract list applies no contract filter and so covers every
    ''' flagged contract.
    ''' </summary>
    Public Shared Function GetProspettoRateInScadenza(elencoContratti As IEnumerable(Of String), data As Date?) As IList(Of DtoProspettoScadenzeLeasing)

        Dim sql As String
        Dim filtroQuery As String
        Dim clause As String
        Dim r As SAPbobsCOM.Recordset
        Dim elenco As New List(Of DtoProspettoScadenzeLeasing)
        Dim riga As DtoProspettoScadenzeLeasing

        filtroQuery = " WHERE A.[U_BRABENEX_IncLeasing] = 'Y' AND A.[U_BRABENEX_ConLeasing] IS NOT NULL  AND A.[U_BRABENEX_ConLeasing] <> ''"

        If elencoContratti.Any Then
            clause = ""
            For Each c As String In elencoContratti
                clause &= ", '" & Replace(c, "'", "''") & "'"
            Next
            filtroQuery &= " AND A.[U_BRABENEX_ConLeasing] IN (" & clause.Substring(2) & ")"
        End If

        If data.HasValue Then
            filtroQuery &= " AND A.[DocDate] <= '" & data.Value.ToSql & "'"
        End If

        ' The year is always grouped here, so every returned row has Anno.
        sql = "SELECT [U_BRABENEX_ConLeasing], SUM([Conta]) AS [Conta], [Anno]"
        sql &= " FROM ( "
        'fatture
        sql &= "SELECT A.[U_BRABENEX_ConLeasing], YEAR(B.[DocDate]) AS [Anno], 1 AS [Conta] "
        sql &= " FROM [PCH1] A INNER JOIN [OPCH] B ON A.[DocEntry] = B.[DocEntry] "
        sql &= filtroQuery
        sql &= vbCrLf & "UNION ALL" & vbCrLf
        sql &= "SELECT A.[U_BRABENEX_ConLeasing], YEAR(B.[DocDate]) AS [Anno], -1 AS [Conta] "
        sql &= " FROM [RPC1] A INNER JOIN [ORPC] B ON A.[DocEntry] = B.[DocEntry] "
        sql &= filtroQuery
        sql &= ") X GROUP BY [U_BRABENEX_ConLeasing], [Anno]"
        sql = sql.ReplaceSquareBracketsToDoubleQuotes

        Try
            r = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try
        While Not r.EoF
            riga = New DtoProspettoScadenzeLeasing
            riga.NumeroContratto = CStr(r.Fields.Item("U_BRABENEX_ConLeasing").Value)
            riga.Anno = CInt(r.Fields.Item("Anno").Value)
            riga.NumeroDocumentiRicevutiAnno = CInt(r.Fields.Item("Conta").Value)
            elenco.Add(riga)
            r.MoveNext()
        End While

        Return elenco
    End Function


    ''' <summary>
    ''' Lists the purchase invoices and credit notes of one contract, one row per document,
    ''' splitting its line totals between lines flagged for inclusion and lines that are not. anno
    ''' restricts the result to one document year and dataA caps the date.
    ''' </summary>
    Public Shared Function GetDocumentiProspetto(numeroContratto As String, anno As Integer?, dataA As Date?) As IList(Of DtoDocumentoLeasing)

        Dim sql As String = ""
        Dim sqlSelect As String = ""
        Dim sqlWhere As String = ""
        Dim sqlGroup As String = ""
        Dim r As SAPbobsCOM.Recordset
        Dim riga As DtoDocumentoLeasing
        Dim elenco As New List(Of DtoDocumentoLeasing)
        Dim clause As String = ""


        ' This is the same amount formula the report queries use, so per-document figures
        ' reconcile with ImportoCanoniAnno.
        clause = "(A.[LineTotal] + A.[VatSum] - A.[DedVatSum])"

        sqlSelect &= "SELECT B.[ObjType], B.[DocEntry], B.[DocNum], B.[DocDate], B.[CardCode], B.[CardName], " &
                               String.Format("SUM(CASE A.[U_BRABENEX_IncLeasing] WHEN 'Y' THEN {0} ELSE 0 END) AS [ImpIncluso], ", clause) &
                               String.Format("SUM(CASE A.[U_BRABENEX_IncLeasing] WHEN 'Y' THEN 0 ELSE {0} END) AS [ImpEscluso] ", clause)

        ' No inclusion flag is required here, so unflagged lines of the contract are read too and
        ' land in ImpEscluso.
        sqlWhere = String.Format(" WHERE A.[U_BRABENEX_ConLeasing] = '{0}'",
                                 Replace(numeroContratto, "'", "''"))
        If anno.HasValue Then
            sqlWhere &= String.Format(" AND YEAR(B.[DocDate]) = {0}", CStr(anno.Value))
        End If
        If dataA.HasValue Then
            sqlWhere &= String.Format(" AND A.[DocDate] <= '{0}'", dataA.Value.ToSql)
        End If

        ' Grouping by the header columns collapses each document's lines into one row.
        sqlGroup = "GROUP BY B.[ObjType], B.[DocEntry], B.[DocNum], B.[DocDate], B.[CardCode], B.[CardName]"

        'fatture acquisto
        sql &= sqlSelect & vbCrLf &
               " FROM [PCH1] A INNER JOIN [OPCH] B ON A.[DocEntry] = B.[DocEntry] " & vbCrLf &
               sqlWhere & vbCrLf &
               sqlGroup
        'note di credito acquisto
        sql &= vbCrLf & "UNION ALL" & vbCrLf
        sql &= sqlSelect & vbCrLf &
               " FROM [RPC1] A INNER JOIN [ORPC] B ON A.[DocEntry] = B.[DocEntry] " & vbCrLf &
               sqlWhere & vbCrLf &
               sqlGroup
        sql = sql.ReplaceSquareBracketsToDoubleQuotes

        Try
            r = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try
        While Not r.EoF
            riga = New DtoDocumentoLeasing
            riga.ObjectType = CStr(r.Fields.Item("ObjType").Value)
            riga.DocEntry = CInt(r.Fields.Item("DocEntry").Value)
            riga.DocNum = CInt(r.Fields.Item("DocNum").Value)
            riga.DocDate = CDate(r.Fields.Item("DocDate").Value)
            riga.CardCode = CStr(r.Fields.Item("CardCode").Value)
            riga.CardName = CStr(r.Fields.Item("CardName").Value)
            riga.ImportoInclusoInProspetto = CDec(r.Fields.Item("ImpIncluso").Value)
            riga.ImportoEsclusoProspetto = CDec(r.Fields.Item("ImpEscluso").Value)
            ' ObjType 19 is the purchase credit note read from ORPC, and its sums are negated so
            ' it offsets invoices as it does in the report queries.
            If riga.ObjectType = "19" Then
                riga.ImportoInclusoInProspetto = -1 * riga.ImportoInclusoInProspetto
                riga.ImportoEsclusoProspetto = -1 * riga.ImportoEsclusoProspetto
            End If

            elenco.Add(riga)
            r.MoveNext()
        End While

        Return elenco
    End Function


End Class
