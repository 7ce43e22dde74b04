' Data-access routines that build SQL text for SAP Business One tables, run it through B1Helper,
' and then either map the rows to objects or only apply updates. FiltroAggiuntivo narrows a list
' of purchase invoices and credit notes by account grouping, payment block and a journal-line
' flag. AggiornaCampiUtenteRiga and RinominaNumeroContrattoLeasing write accrual and leasing user
' fields directly into document line tables. The nested RateiRisconti class builds the
' accrual/deferral report from document lines and journal-entry lines in one UNION ALL query, with
' a shared helper for the already-processed filter, and lists journal entries linked to a master
' object. Every member is Shared and no state is kept between calls.
Imports System.Data
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common
Imports VELLANIA.Common.XmlStructure

''' <summary>
''' Each method builds its own SQL string from its arguments, executes it, and returns either mapped
''' rows or nothing; most wrap execution errors in LastSqlException together with the statement that
''' failed.
''' </summary>
Public Class DocumentoDM

    ''' <summary>
    ''' Applica un filtro sulla lista dei documenti passati in ingresso (sulla base dei parametri passati), e restituisce
    ''' una lista caratterizzata ulteriormente da tutti i documenti che cotengono le righe con i conti selezionati
    ''' </summary>
    Public Shared Function FiltroAggiuntivo(ByVal docs As IList(Of Documento), _
                                            ByVal codiciRaggruppamento As IList(Of String), _
                                            ByVal bloccoPagamenti As Boolean?, _
                                            ByVal conai As Boolean?) As IList(Of Documento)
        ' Only documents whose ObjectType is "18" or "19" reach the database, and documents of any
        ' other type never appear in the result. The returned Documento objects are new instances
        ' that carry only DocEntry and ObjectType, so other data on the input objects is not
        ' carried over.
        Dim lstFiltrato As New List(Of Documento)
        Dim condWhere As String = ""

        ' Nothing means no grouping filter at all. An empty list appends " AND 1 = 0", so every
        ' branch returns no rows and the result is empty. Example: codes A and B'C build ", 'A',
        ' 'B''C'"; Substring(2) then drops the leading comma and space, giving IN ('A', 'B''C').
        If Not codiciRaggruppamento Is Nothing Then
            If codiciRaggruppamento.Count > 0 Then
                For Each codRagg In codiciRaggruppamento
                    condWhere &= ", '" & Replace(codRagg, "'", "''") & "'"
                Next
                condWhere = " AND COALESCE(B.""U_BRABENEX_RAGGRUPPA"", '') IN (" & condWhere.Substring(2) & ") "
            Else
                condWhere = " AND 1 = 0"
            End If
        End If

        ' A null value skips this filter; True and False compare the header PayBlock flag with 'Y'
        ' and 'N'. The same condWhere is appended to both the invoice branch and the credit-note
        ' branch.
        If bloccoPagamenti.HasValue Then
            condWhere &= " AND A.""PayBlock"" = '" & IIf(bloccoPagamenti.Value, "Y", "N").ToString() & "'"
        End If

        ' The flag is read from the journal lines (alias E) of the document's transaction, and a
        ' missing value counts as 'N'.
        If conai.HasValue Then
            condWhere &= " AND COALESCE(E.""U_BRABENEX_CONAI"", 'N') = '" & IIf(conai.Value, "Y", "N").ToString & "'"
        End If

        ' Each branch starts with " UNION " so the two branches can be concatenated in any
        ' combination. Because JDT1 is inner-joined, a document is returned only if its
        ' transaction has journal lines.
        Dim sqlRif As String = " UNION SELECT A.""DocEntry"", A.""ObjType"" " & _
                               "FROM ""OPCH"" A " & _
                               "INNER JOIN ""PCH1"" C ON A.""DocEntry"" = C.""DocEntry"" " & _
                               "LEFT OUTER JOIN ""OACT"" B ON C.""AcctCode"" = B.""AcctCode"" " & _
                               "LEFT OUTER JOIN ""OJDT"" D ON A.""TransId"" = D.""TransId"" " & _
                               "INNER JOIN ""JDT1"" E ON D.""TransId"" = E.""TransId"" " & _
                               "WHERE A.""DocEntry"" IN ("
        Dim sqlInt As String = ""
        Dim sql As String = ""
        Dim sqlFull As String = ""

        Dim docsDistinct As IEnumerable(Of Documento)

        'Se esistono delle fatture acquisto in lista
        docsDistinct = docs.Where(Function(d) d.ObjectType = CStr(18))
        ' Count and the For Each both enumerate the lazy Where query. Ids are joined with ", " and
        ' Substring(2) removes the first separator, e.g. entries 12 and 15 give "IN (12, 15)".
        If docsDistinct.Count > 0 Then
            'Viene costruita una lista di tutti gli id dei suddetti documenti
            For Each doc As Documento In docsDistinct
                sqlInt &= ", " & doc.DocEntry.ToString()
            Next
            'Viene aggiunta alla query la stringa relativa a tutti i documenti da filtrare, e viene aggiunta la clausola where relativa al filtro da applicare, raggruppando per DocEntry e ObjType
            sql = sqlRif & sqlInt.Substring(2) & ") " & condWhere & " GROUP BY A.""DocEntry"", A.""ObjType"""

            sqlFull &= sql
        End If

        sqlRif = " UNION SELECT A.""DocEntry"", A.""ObjType"" " & _
                 "FROM ""ORPC"" A " & _
                 "INNER JOIN ""RPC1"" C ON A.""DocEntry"" = C.""DocEntry"" " & _
                 "LEFT OUTER JOIN ""OACT"" B ON C.""AcctCode"" = B.""AcctCode"" " & _
                 "LEFT OUTER JOIN ""OJDT"" D ON A.""TransId"" = D.""TransId"" " & _
                 "INNER JOIN ""JDT1"" E ON D.""TransId"" = E.""TransId"" " & _
                 "WHERE A.""DocEntry"" IN ("
        sqlInt = ""

        'Se esistono delle note acquisto in lista
        docsDistinct = docs.Where(Function(d) d.ObjectType = CStr(19))
        If docsDistinct.Count > 0 Then
            'Viene costruita una lista di tutti gli id dei suddetti documenti
            For Each doc As Documento In docsDistinct
                sqlInt &= ", " & doc.DocEntry.ToString()
            Next
            'Viene aggiunta alla query la stringa relativa a tutti i documenti da filtrare, e viene aggiunta la clausola where relativa al filtro da applicare, raggruppando per DocEntry e ObjType
            sql = sqlRif & sqlInt.Substring(2) & ") " & condWhere & " GROUP BY A.""DocEntry"", A.""ObjType"""
            sqlFull &= sql
        End If

        ' When neither document type is present, no query is run and the empty list is returned.
        If sqlFull.Length > 0 Then
            ' Removes the seven-character " UNION " that heads whichever branch came first. Plain
            ' UNION also drops duplicate DocEntry/ObjType pairs across branches.
            sqlFull = sqlFull.Substring(7)
            'Viene fatta un'unica query per le fatture/note acquisto.
            Dim rs As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sqlFull)

            While Not rs.EoF
                Dim doc As New Documento
                doc.DocEntry = CInt(rs.Fields.Item("DocEntry").Value)
                doc.ObjectType = rs.Fields.Item("ObjType").Value.ToString
                lstFiltrato.Add(doc)
                rs.MoveNext()
            End While

        End If

        Return lstFiltrato
    End Function

    Public Shared Sub AggiornaCampiUtenteRiga(ByVal doc As SAPbobsCOM.Documents, ByVal linea As Integer, aggiornaRateiRiscontiDiTutteLeRighe As Boolean)
        Dim sql As String = ""
        Dim sqlArg As String
        Dim tabella As String
        ' Positions Lines on the requested line, so the user fields read below and Lines.LineNum
        ' both refer to that line.
        doc.Lines.SetCurrentLine(linea)
        ' The line table follows the document type; any other type throws before any SQL is built.
        Select Case (doc.DocObjectCode)
            Case SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
                tabella = "PCH1"
            Case SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
                tabella = "RPC1"
            Case SAPbobsCOM.BoObjectTypes.oInvoices
                tabella = "INV1"
            Case SAPbobsCOM.BoObjectTypes.oCreditNotes
                tabella = "RIN1"
            Case Else
                Throw New ApplicationException("Tipo documento non supportato.")
        End Select

        ' The three accrual fields are kept in sqlArg because the optional second update reuses
        ' exactly the same SET list.
        sqlArg = "SET ""U_BRABENEX_RateoRisc"" = '" & CStr(doc.Lines.UserFields.Fields.Item("U_BRABENEX_RateoRisc").Value) & "', " & _
                 "    ""U_BRABENEX_RatDataIni"" = " & CDate(doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataIni").Value).ToSqlManageDbNull & ", " & _
                 "    ""U_BRABENEX_RatDataFin"" = " & CDate(doc.Lines.UserFields.Fields.Item("U_BRABENEX_RatDataFin").Value).ToSqlManageDbNull

        Try
            ' Writes straight into the line table, keyed by DocEntry and LineNum, so the document
            ' must already exist in the database for a row to match. A failure is rethrown as
            ' LastSqlException carrying the statement text.
            sql = "UPDATE """ & tabella & """ " & sqlArg & ", " & _
                  "    ""U_BRABENEX_ConLeasing"" = '" & Replace(CStr(doc.Lines.UserFields.Fields.Item("U_BRABENEX_ConLeasing").Value), "'", "''") & "', " & _
                  "    ""U_BRABENEX_IncLeasing"" = '" & Replace(CStr(doc.Lines.UserFields.Fields.Item("U_BRABENEX_IncLeasing").Value), "'", "''") & "' "
            sql &= " WHERE ""DocEntry"" = " & doc.DocEntry & " AND ""LineNum"" = " & doc.Lines.LineNum
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try

        ' The second update copies the current line's accrual values onto every line of the same
        ' document, replacing whatever the other lines held; the leasing fields are left out of
        ' it.
        If aggiornaRateiRiscontiDiTutteLeRighe Then
            Try
                sql = "UPDATE """ & tabella & """ " & sqlArg & " " & _
                      "WHERE ""DocEntry"" = " & doc.DocEntry
                B1Helper.ExecuteQuery(sql)
            Catch ex As Exception
                Throw New LastSqlException(ex.ToString, ex, sql)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only purchase invoice and purchase credit note lines are touched, and each UPDATE replaces
    ''' every exact match of the old number. The two statements run one after another, so if the
    ''' second fails the first has already run. In that case sql holds the failing statement passed
    ''' to LastSqlException.
    ''' </summary>
    Public Shared Sub RinominaNumeroContrattoLeasing(ByVal numeroContratto As String, _
                                                     ByVal nuovoNumeroContratto As String)
        Dim sql As String = ""
        Dim lsTabelle As New List(Of String)
        lsTabelle.Add("PCH1")
        lsTabelle.Add("RPC1")

        Try
            For Each tbl As String In lsTabelle
                sql = "UPDATE """ & tbl & """ SET ""U_BRABENEX_ConLeasing"" = '" & Replace(nuovoNumeroContratto, "'", "''") & "' WHERE ""U_BRABENEX_ConLeasing"" = '" & Replace(numeroContratto, "'", "''") & "'"
                B1Helper.ExecuteQuery(sql)
            Next
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try

    End Sub

    ''' <summary>
    ''' GetProspetto combines per-source SELECTs into one report query, relying on the two private
    ''' builders. GetPrimeNoteGenerate separately lists journal entries linked to a master object.
    ''' </summary>
    Public Class RateiRisconti

        ''' <summary>
        ''' Builds one union branch for a header/line table pair. Every column is aliased to the
        ''' same names and order as the journal-entry branch in GetProspetto, and constants such as
        ''' 0 AS "TransId" and '' AS "DebCred" fill the columns documents lack, because UNION ALL
        ''' matches columns by position.
        ''' </summary>
        Private Shared Function BuildSqlProspettoDocumento(ByVal tabTestata As String, ByVal tabDettaglio As String, _
                                                           q As DtoProspettoRateoQuery) As String
            Dim sql As String
            Dim sqlDataFilter As String = ""

            'Filtro utente su tipo data
            Select Case q.TipoData
                ' The chosen column feeds DataRif, which GetProspetto filters and sorts on, and it
                ' is also the column checked against the DataDa–DataA range.
                Case DtoProspettoRateoQuery.EnTipoData.TipoData_DataRegistrazione
                    sqlDataFilter = "DocDate"
                Case DtoProspettoRateoQuery.EnTipoData.TipoData_DataDocumento
                    sqlDataFilter = "TaxDate"
            End Select

            ' ItemCode and Dscription show the item for item documents ('I') and the account for
            ' service documents ('S'). Example for Importo: LineTotal 100, VatSum 22, DedVatSum 22
            ' gives 100; with DedVatSum 0 it gives 122. Only lines flagged U_BRABENEX_RateoRisc =
            ' 'Y' are read.
            sql = String.Format("SELECT A.""ObjType"", A.""DocNum"", A.""DocDate"" AS ""DataReg"", A.""TaxDate"" AS ""DataDoc"", A.""{0}"" AS ""DataRif"", ", sqlDataFilter) & _
                  "A.""DocEntry"", 0 AS ""TransId"", A.""DocType"", A.""CardCode"", A.""CardName"", " & _
                  "CASE A.""DocType"" WHEN 'I' THEN B.""ItemCode"" WHEN 'S' THEN B.""AcctCode"" END AS ""ItemCode"", " & _
                  "CASE A.""DocType"" WHEN 'I' THEN B.""Dscription"" WHEN 'S' THEN C.""AcctName"" END AS ""Dscription"", " & _
                  "'' AS ""DebCred"", " & _
                  "B.""LineTotal"" + B.""VatSum"" - B.""DedVatSum"" AS ""Importo"", " & _
                  "B.""U_BRABENEX_RatDataIni"", B.""U_BRABENEX_RatDataFin"", " & _
                  "'' AS ""Nota"", " & _
                  "B.""AcctCode"", B.""Project"", '' AS ""ShortName"", A.""CANCELED"", B.""OcrCode"", B.""OcrCode2"", " & _
                  "B.""OcrCode3"", B.""OcrCode4"", B.""OcrCode5"", " & _
                  "B.""LineNum"" AS ""IdRiga"", '' AS ""U_RING_RR_Mast_ObjTy"", 0 AS ""U_RING_RR_Mast_ObjId"", C.""ActType"", " & _
                  "A.""Series"", A.""JrnlMemo"", A.""BPLId"" " & _
                  "FROM " & tabTestata & " A " & _
                  "INNER JOIN " & tabDettaglio & " B On A.""DocEntry"" = B.""DocEntry"" " & _
                  "INNER JOIN OACT C On B.""AcctCode"" = C.""AcctCode"" " & _
                  "WHERE B.""U_BRABENEX_RateoRisc"" = 'Y' " & _
                  String.Format("AND A.""{0}"" BETWEEN '", sqlDataFilter) & q.DataDa.ToSql & "' AND '" & q.DataA.ToSql & "' "

            ' A line qualifies if the competence date falls inside its start–end period. A rateo
            ' attivo also keeps lines whose period ended before that date, and a risconto passivo
            ' keeps lines whose period starts after it. Example: competence 31/12 with a period
            ' 01/01–31/03 of the next year is kept only for a risconto passivo. The parenthesis
            ' opened here is closed by the OR branch.
            If q.IncludiDataCompetenzaNelFiltro Then
                sql &= "AND ('" & q.DataCompetenza.ToSql & "' BETWEEN B.""U_BRABENEX_RatDataIni"" AND B.""U_BRABENEX_RatDataFin"" "
                Select Case q.TipoRettifica
                    Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RateoAttivo
                        sql &= "     OR (B.""U_BRABENEX_RatDataFin"" < '" & q.DataCompetenza.ToSql & "')) "
                    Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RiscontoPassivo
                        sql &= "     OR (B.""U_BRABENEX_RatDataIni"" > '" & q.DataCompetenza.ToSql & "')) "
                End Select
            End If

            'Filtro utente ripreso dalla query IB5
            sql &= BuildDocumentiElaboratiWherePart(q.DocumentiElaborati, "DocEntry", "LineNum", q.TipoRettifica)

            'Filtro utente su Divisa
            If Not String.IsNullOrWhiteSpace(q.CodiceDivisa) Then
                ' Compares the line's Currency column, with quotes in the code doubled.
                sql &= String.Format(" AND B.""Currency"" = '{0}'", Replace(q.CodiceDivisa, "'", "''"))
            End If

            ' The trailing line break keeps the next "UNION ALL" that GetProspetto appends on its
            ' own line.
            sql &= vbCrLf

            Return sql
        End Function

        ''' <summary>
        ''' Matches rows against the U_RING_RR_Orig_* fields using A."ObjType" plus the given id and
        ''' line columns, so callers must alias the header as A and the line as B. Documents pass
        ''' DocEntry/LineNum and journal entries pass TransId/Line_ID.
        ''' </summary>
        Private Shared Function BuildDocumentiElaboratiWherePart(ByVal documentiElaborati As DtoProspettoRateoQuery.EnDocumentiElaborati, _
                                                                 ByVal docIdField As String, _
                                                                 ByVal rigIdField As String, _
                                                                 ByVal tipoRettifica As DtoProspettoRateoQuery.EnTipoRettifica) As String
            Dim clause As String = ""
            Dim exists As String = ""
            Dim andOr As String = ""
            Dim tipoRet As String = ""
            Dim tipoRettAndOr As String = ""

            ' Exclusion yields NOT EXISTS … AND NOT EXISTS, meaning no match in either table.
            ' Inclusion yields EXISTS … OR EXISTS, meaning a match in at least one.
            Select Case documentiElaborati
                Case DtoProspettoRateoQuery.EnDocumentiElaborati.NonFiltrare
                    Return ""
                Case DtoProspettoRateoQuery.EnDocumentiElaborati.EscludiDocumentiElaborati
                    exists = "NOT"
                    andOr = "AND"
                Case DtoProspettoRateoQuery.EnDocumentiElaborati.IncludiSoloDocumentiElaborati
                    andOr = "OR"
            End Select

            ' Only marks of the same adjustment type, 'NN', or NULL count as processed; e.g. a
            ' rateo attivo produces IN ('RA', 'NN').
            Select Case tipoRettifica
                Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RateoAttivo
                    tipoRet = "RA"
                Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RiscontoPassivo
                    tipoRet = "RI"
            End Select
            tipoRettAndOr = String.Format("AND (ET.""U_RING_RR_TipoRett"" IN ('{0}', 'NN') OR ET.""U_RING_RR_TipoRett"" IS NULL)", tipoRet)

            ' The first subquery looks at OBTF/BTF1 rows with status 'O'. The second looks at
            ' journal entries that are not themselves reversals (StornoToTr null) and that no
            ' other entry reverses, so a reversed posting no longer counts as processed.
            Return vbCrLf & _
                "AND (" & _
                    String.Format("     {0} EXISTS (SELECT 1 ", exists) & _
                    "FROM ""BTF1"" ED INNER JOIN ""OBTF"" ET ON ET.""TransId"" = ED.""TransId"" AND ET.""BatchNum"" = ED.""BatchNum"" " & _
                    "WHERE ET.""BtfStatus"" = 'O' " & _
                    "AND ED.""U_RING_RR_Orig_ObjTy"" = A.""ObjType"" " & _
                    String.Format("AND ED.""U_RING_RR_Orig_ObjId"" = A.""{0}"" ", docIdField) & _
                    String.Format("AND ED.""U_RING_RR_Orig_ObjLi"" = B.""{0}"" ", rigIdField) & _
                    String.Format("{0}){1}", tipoRettAndOr, vbCrLf) & _
                    String.Format("     {0}", andOr) & _
                    String.Format("     {0} EXISTS (SELECT 1 ", exists) & _
                    "FROM ""JDT1"" ED INNER JOIN ""OJDT"" ET ON ET.""TransId"" = ED.""TransId"" " & _
                    "WHERE ET.""StornoToTr"" IS NULL " & _
                    "AND ED.""U_RING_RR_Orig_ObjTy"" = A.""ObjType"" " & _
                    String.Format("AND ED.""U_RING_RR_Orig_ObjId"" = A.""{0}"" ", docIdField) & _
                    String.Format("AND ED.""U_RING_RR_Orig_ObjLi"" = B.""{0}"" ", rigIdField) & _
                    "AND NOT EXISTS (SELECT 1 FROM ""OJDT"" ETS WHERE ETS.""StornoToTr"" = ET.""TransId"") " & _
                    String.Format("{0}){1}", tipoRettAndOr, vbCrLf) & _
                    "    )"
        End Function

        ''' <summary>
        ''' Each selected source adds a branch prefixed with "UNION ALL". At least one Includi flag
        ''' must be set; with none, sqlPayload stays empty and Substring(9) below throws.
        ''' </summary>
        Public Shared Function GetProspetto(q As DtoProspettoRateoQuery, _
                                            doEventsAction As Action) As IList(Of DtoProspettoRateo)
            Dim sqlPayload As String = ""
            Dim sqlFilter As String = ""
            Dim recordset As B1RecordsetStructure.Recordset
            Dim rateo As DtoProspettoRateo
            Dim lstResult As New List(Of DtoProspettoRateo)

            'Fatture acquisto
            If q.IncludiFattureFornitore Then
                sqlPayload &= "UNION ALL" & vbCrLf
                sqlPayload &= BuildSqlProspettoDocumento("OPCH", "PCH1", q)
                sqlPayload &= vbCrLf
            End If

            'Note acquisto
            If q.IncludiNoteCreditoFornitore Then
                sqlPayload &= "UNION ALL" & vbCrLf
                sqlPayload &= BuildSqlProspettoDocumento("ORPC", "RPC1", q)
                sqlPayload &= vbCrLf
            End If

            'Fatture vendita
            If q.IncludiFattureVendita Then
                sqlPayload &= "UNION ALL" & vbCrLf
                sqlPayload &= BuildSqlProspettoDocumento("OINV", "INV1", q)
                sqlPayload &= vbCrLf
            End If

            'Note vendita
            If q.IncludiNoteCreditoVendita Then
                sqlPayload &= "UNION ALL" & vbCrLf
                sqlPayload &= BuildSqlProspettoDocumento("ORIN", "RIN1", q)
                sqlPayload &= vbCrLf
            End If

            'Prime note
            If q.IncludiPrimaNota Then
                Dim docEntryResultField As String = ""

                ' Journal entries use RefDate where documents use DocDate for the registration
                ' date.
                Select Case q.TipoData
                    Case DtoProspettoRateoQuery.EnTipoData.TipoData_DataRegistrazione
                        docEntryResultField = "RefDate"
                    Case DtoProspettoRateoQuery.EnTipoData.TipoData_DataDocumento
                        docEntryResultField = "TaxDate"
                End Select

                'Prima nota
                sqlPayload &= "UNION ALL" & vbCrLf
                ' TransId doubles as DocEntry so journal rows share the id columns with documents.
                ' Importo takes Credit or Debit according to the line's DebCred side, and Canceled
                ' is 'C' when the entry reverses another one. Journal lines are selected by
                ' U_BRABENEX_Rateo, not by the document flag.
                sqlPayload &= String.Format("SELECT A.""ObjType"", A.""Number"" As ""DocNum"", A.""RefDate"" As ""DataReg"", A.""TaxDate"" AS ""DataDoc"", A.""{0}"" AS ""DataRif"", ", docEntryResultField) & _
                              "A.""TransId"" As ""DocEntry"", A.""TransId"", '' AS ""DocType"", '' AS ""CardCode"", '' AS ""CardName"", " & _
                              "B.""Account"" AS ""ItemCode"", C.""AcctName"" AS ""Dscription"", B.""DebCred"", " & _
                              "CASE B.""DebCred"" WHEN 'C' THEN B.""Credit"" WHEN 'D' THEN B.""Debit"" END AS ""Importo"", " & _
                              "B.""U_BRABENEX_RatDataIni"", B.""U_BRABENEX_RatDataFin"", " & _
                              "B.""LineMemo"" AS ""Nota"", " & _
                              "B.""Account"" AS ""AcctCode"", B.""Project"", B.""ShortName"", " & _
                              "CASE WHEN A.""StornoToTr"" IS NULL THEN '' ELSE 'C' END AS ""Canceled"", " & _
                              "B.""ProfitCode"" AS ""OcrCode"", B.""OcrCode2"", B.""OcrCode3"", B.""OcrCode4"", B.""OcrCode5"", " & _
                              "B.""Line_ID"" AS ""IdRiga"", B.""U_RING_RR_Mast_ObjTy"", B.""U_RING_RR_Mast_ObjId"", C.""ActType"", " & _
                              "A.""Series"", A.""Memo"" AS ""JrnlMemo"", B.""BPLId"" " & _
                              "FROM OJDT A " & _
                              "INNER JOIN JDT1 B ON A.""TransId"" = B.""TransId"" " & _
                              "INNER JOIN OACT C ON B.""Account"" = C.""AcctCode"" " & _
                              "WHERE B.""U_BRABENEX_Rateo"" = 'Y' " & _
                              String.Format("AND A.""{0}"" BETWEEN '", docEntryResultField) & q.DataDa.ToSql & "' AND '" & q.DataA.ToSql & "' "

                ' Same competence-period rule as in BuildSqlProspettoDocumento, applied to the
                ' journal-line date fields.
                If q.IncludiDataCompetenzaNelFiltro Then
                    sqlPayload &= "AND ('" & q.DataCompetenza.ToSql & "' BETWEEN B.""U_BRABENEX_RatDataIni"" AND B.""U_BRABENEX_RatDataFin"" "
                    Select Case q.TipoRettifica
                        Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RateoAttivo
                            sqlPayload &= "     OR (B.""U_BRABENEX_RatDataFin"" < '" & q.DataCompetenza.ToSql & "')) "
                        Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RiscontoPassivo
                            sqlPayload &= "     OR (B.""U_BRABENEX_RatDataIni"" > '" & q.DataCompetenza.ToSql & "')) "
                    End Select
                End If

                'Filtro utente ripreso dalla query IB5
                sqlPayload &= BuildDocumentiElaboratiWherePart(q.DocumentiElaborati, "TransId", "Line_ID", q.TipoRettifica)

                'Filtro utente su Divisa
                If Not String.IsNullOrWhiteSpace(q.CodiceDivisa) _
                   AndAlso q.CodiceDivisa = Context.B1Params.DivisaLocale Then
                    ' When the requested currency equals Context.B1Params.DivisaLocale, lines with
                    ' no FCCurrency are selected; any other code must equal FCCurrency.
                    sqlPayload &= " AND B.""FCCurrency"" IS NULL"
                ElseIf Not String.IsNullOrWhiteSpace(q.CodiceDivisa) Then
                    sqlPayload &= String.Format(" AND B.""FCCurrency"" = '{0}'", Replace(q.CodiceDivisa, "'", "''"))
                End If

                sqlPayload &= vbCrLf
            End If

            ' Removes the nine-character "UNION ALL" of the first branch; the line break after it
            ' remains and does no harm.
            sqlPayload = sqlPayload.Substring(9)

            ' Wrapping the union in a derived table lets the filters below use the aliases DataRif
            ' and Series that every branch shares.
            sqlPayload = "SELECT * FROM (" & sqlPayload & ") X"

            'Filtro minimo di validità globale per ogni query effettuata, in base al tipo rettifica e alla data competenza
            Select Case q.TipoRettifica
                ' A rateo attivo keeps rows whose reference date is after the competence date,
                ' while a risconto passivo keeps rows on or before it.
                Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RateoAttivo
                    sqlFilter &= " AND ""DataRif"" > '" & q.DataCompetenza.ToSql & "' "
                Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RiscontoPassivo
                    sqlFilter &= " AND ""DataRif"" <= '" & q.DataCompetenza.ToSql & "' "
            End Select

            If q.IdSerie.HasValue Then
                sqlFilter &= String.Format(" AND ""Series"" = {0}", q.IdSerie.Value)
            End If

            If sqlFilter <> "" Then
                ' Substring(4) drops the first " AND", so " AND "DataRif" > '…'" becomes " WHERE
                ' "DataRif" > '…'"; if no filter was added, no WHERE is written.
                sqlFilter = " WHERE " & sqlFilter.Substring(4)
            End If

            sqlPayload &= sqlFilter
            sqlPayload &= " ORDER BY ""DataRif"", ""ObjType"", ""DocEntry"""

            Try
                ' On failure the whole generated statement travels inside LastSqlException.
                recordset = B1Helper.ExecuteQueryAsNetRecordset(sqlPayload)
            Catch ex As Exception
                Throw New LastSqlException(ex.ToString, ex, sqlPayload)
            End Try

            For Each row As B1RecordsetStructure.RecordsetRow In recordset.Rows
                Dim val As Integer

                rateo = New DtoProspettoRateo
                rateo.ObjType = row.GetField("ObjType").Value
                rateo.TipoDoc = Servizi.ServiziDocumento.GetCodiceTipoDocumento(row.GetField("ObjType").Value)
                rateo.NumeroDoc = row.GetField("DocNum").GetIntValue
                rateo.DataRegDoc = row.GetField("DataReg").GetDateValue.Value
                rateo.DataDoc = row.GetField("DataDoc").GetDateValue.Value
                rateo.IdDocumento = row.GetField("DocEntry").GetIntValue
                rateo.NumeroTransazione = row.GetField("TransId").GetIntValue
                rateo.CodiceBP = row.GetField("CardCode").Value
                rateo.RagioneSociale = row.GetField("CardName").Value
                Select Case row.GetField("DocType").Value
                    Case "S"
                        rateo.TipoRiga = "Servizio"
                    Case "I"
                        rateo.TipoRiga = "Articolo"
                    Case Else
                        rateo.TipoRiga = ""
                End Select
                rateo.IdRiga = row.GetField("IdRiga").GetIntValue
                rateo.CodiceArticoloConto = row.GetField("ItemCode").Value
                rateo.DescrizioneArticoloConto = row.GetField("Dscription").Value
                ' Journal sides 'C' and 'D' become "A" and "D"; document rows carry '' and so get
                ' an empty value.
                Select Case row.GetField("DebCred").Value
                    Case "C"
                        rateo.DareAvere = "A"
                    Case "D"
                        rateo.DareAvere = "D"
                    Case Else
                        rateo.DareAvere = ""
                End Select
                rateo.ImportoRiga = row.GetField("Importo").GetDecimalValue
                rateo.DataInizioCompetenza = row.GetField("U_BRABENEX_RatDataIni").GetDateValueOrSapDefault
                rateo.DataFineCompetenza = row.GetField("U_BRABENEX_RatDataFin").GetDateValueOrSapDefault
                rateo.Nota = row.GetField("Nota").Value
                rateo.Conto = row.GetField("AcctCode").Value
                rateo.CodiceProgetto = row.GetField("Project").Value
                rateo.ShortName = row.GetField("ShortName").Value
                rateo.Canceled = row.GetField("CANCELED").Value
                rateo.CodiceRegolaDistribuzione = row.GetField("OcrCode").Value
                rateo.CodiceRegolaDistribuzione2 = row.GetField("OcrCode2").Value
                rateo.CodiceRegolaDistribuzione3 = row.GetField("OcrCode3").Value
                rateo.CodiceRegolaDistribuzione4 = row.GetField("OcrCode4").Value
                rateo.CodiceRegolaDistribuzione5 = row.GetField("OcrCode5").Value
                rateo.ObjTypeMaster = row.GetField("U_RING_RR_Mast_ObjTy").Value
                rateo.IdOggettoMaster = row.GetField("U_RING_RR_Mast_ObjId").GetIntValue
                Select Case row.GetField("ActType").Value
                    Case "I"
                        rateo.TipoConto = DtoProspettoRateo.EnTipoConto.Income
                    Case "E"
                        rateo.TipoConto = DtoProspettoRateo.EnTipoConto.Expenses
                    Case "N"
                        rateo.TipoConto = DtoProspettoRateo.EnTipoConto.Other
                    Case Else
                        rateo.TipoConto = DtoProspettoRateo.EnTipoConto.NA
                End Select
                rateo.DescrizionePrimaNota = row.GetField("JrnlMemo").Value
                ' Tipo comes from the query rather than the row. Any other TipoRettifica throws
                ' here, but only once at least one row has been returned.
                Select Case q.TipoRettifica
                    Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RateoAttivo
                        rateo.Tipo = DtoProspettoRateo.EnTipoRettifica.RateoAttivo
                    Case DtoProspettoRateoQuery.EnTipoRettifica.TipoRettifica_RiscontoPassivo
                        rateo.Tipo = DtoProspettoRateo.EnTipoRettifica.RiscontoPassivo
                    Case Else
                        Throw New NotSupportedException(String.Format("Tipo rettifica '{0}' non supportato.", q.TipoRettifica.ToString))
                End Select

                ' A BPLId of zero or below leaves IdFiliale at its default value.
                val = row.GetField("BPLId").GetIntValue
                If val > 0 Then
                    rateo.IdFiliale = val
                End If

                lstResult.Add(rateo)

            Next

            Return lstResult
        End Function

        ''' <summary>
        ''' Returns journal entries that have at least one line whose master type and id match.
        ''' EXISTS keeps each entry once even when several lines match, the result is ordered by
        ''' TransId, and it is an empty list when nothing matches.
        ''' </summary>
        Public Shared Function GetPrimeNoteGenerate(ByVal masterObjType As String, ByVal masterId As Integer) As IList(Of DtoPrimaNota)
            Dim lst As New List(Of DtoPrimaNota)
            Dim sql As String = ""
            Dim rs As SAPbobsCOM.Recordset
            Dim r As SAPbobsCOM.Fields
            Dim pn As DtoPrimaNota
            sql = "SELECT A.""TransId"", A.""Number"", A.""RefDate"", A.""LocTotal"", A.""Memo"" " & _
                  "FROM ""OJDT"" A " & _
                  "WHERE EXISTS (SELECT 1 " & _
                  "FROM ""JDT1"" B " & _
                  String.Format("WHERE B.""TransId"" = A.""TransId"" And B.""U_RING_RR_Mast_ObjTy"" = '{0}' AND B.""U_RING_RR_Mast_ObjId"" = {1}) ", Replace(masterObjType, "'", "''"), masterId) & _
                  "ORDER BY A.""TransId"""

            Try
                rs = B1Helper.ExecuteQuery(sql)
            Catch ex As Exception
                Throw New LastSqlException(ex.ToString, ex, sql)
            End Try

            ' Each record becomes one DtoPrimaNota, with values converted straight from the
            ' recordset fields.
            While Not rs.EoF
                pn = New DtoPrimaNota
                r = rs.Fields
                pn.NumeroTransazione = CInt(r.Item("TransId").Value)
                pn.Numero = CInt(r.Item("Number").Value)
                pn.DataRegistrazione = CDate(r.Item("RefDate").Value)
                pn.Totale = CDec(r.Item("LocTotal").Value)
                pn.Osservazioni = CStr(r.Item("Memo").Value)
                lst.Add(pn)
                rs.MoveNext()
            End While

            Return lst
        End Function

    End Class

End Class
