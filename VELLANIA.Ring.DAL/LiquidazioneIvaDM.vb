' Reads and writes VAT settlement data in an SAP Business One company through SAPbobsCOM
' recordsets and the general service. GetCalcoloLiquidazione builds one UNION ALL query over
' journal VAT lines and B1_VatView, runs it with B1Helper.ExecuteQuery and turns each grouped row
' into a DtoLiquidazioneIva. The CRUD methods read settlement records from the user table
' @BRABENEX_LIQIVA through DataReaderToClass and return LiquidazioneIvaSconosciuta when nothing
' matches. Crea stores a new record after AssegnaId gives it a Code. GetWhereInSerieDaRegistri
' supplies the series list that both query builders use to filter by register. The nested
' RiepilogoIva class builds a per-VAT-code summary query and fills a typed report dataset.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.DAL.Extensions

''' <summary>
''' Every member is Shared and the class holds no state, so each call builds its own SQL and works
''' on its own recordset.
''' </summary>
Public Class LiquidazioneIvaDM

#Region " Calcolo liquidazione "

    ''' <summary>
    ''' Calcola la liquidazione.
    ''' </summary>
    ''' <param name="dataInizio">Data da cui eseguire il calcolo.</param>
    ''' <param name="dataFine">Data fino a cui eseguire il calcolo.</param>
    ''' <returns>Lista di registrazioni trovate sulle testate (OJDT) e righe (JDT1).</returns>
    Public Shared Function GetCalcoloLiquidazione(ByVal dataInizio As Date, ByVal dataFine As Date, ByVal soloSerieDefiniteNeiRegistri As Boolean, _
                                                  ByVal registriAttivi As IList(Of RegistroIvaDefinizione), ByVal tipoData As EnumTipoDataIVA) As IList(Of DtoLiquidazioneIva)

        ' Tutta la logica di calcolo è in stored procedures, per poterla richiamare anche da report.
        Dim sql As String
        Dim recCalcolo As SAPbobsCOM.Recordset
        Dim liste As New List(Of DtoLiquidazioneIva)()
        Dim item As DtoLiquidazioneIva
        Dim SegnoAcq As String = ""
        ' Stays empty unless the series filter is requested; it is only read under the same
        ' soloSerieDefiniteNeiRegistri checks below.
        Dim wherein As String = ""
        Dim colDataTestata As String = ""    '  a seconda del DataTRA, ho data fattura negli article documents, e data semplice altrove.
        Dim colDataRiga As String = ""

        ' The series list is computed once and reused by both UNION branches, so headers and VAT
        ' view rows are filtered on the same set of series.
        If soloSerieDefiniteNeiRegistri Then
            wherein = GetWhereInSerieDaRegistri(registriAttivi)
        End If

        ' The first branch filters JDT1 (T0) on colDataTestata and the second filters B1_VatView
        ' on colDataRiga. With DataRegistrazione these differ (RefDate against DocDate). With
        ' DataRegistrazionePIVA both branches use VatDate. Only these two enum values set the
        ' column names.
        Select Case tipoData
            Case EnumTipoDataIVA.DataRegistrazione
                colDataTestata = "RefDate"
                colDataRiga = "DocDate"

            Case EnumTipoDataIVA.DataRegistrazionePIVA
                colDataTestata = "VatDate"
                colDataRiga = "VatDate"
        End Select

        ' Credito e debito derivanti da registrazioni manuali.
        '* con CASE SERIALIZE, ho aggiunto la somma che deducibile Credit/Debit, nel caso una riga abbia solo TaxType nullo.
        '*SEGNI* non moltiplichiamo per -1 il securitygroup, in quanto i segni sono al contrario rispetto alle righe vat
        sql = "SELECT SUM(T0.""Credit"") AS Credit, SUM(T0.""Debit"") AS Debit, T1.""Category"", T1.""IsEC"", T2.""Corisptivi"", T1.""AcqstnRvrs"", T0.""SourceLine"", T0.""DebCred"", T0.""TransType"", T2.""Series"", T1.""SplitPaymt"", 'N' AS ""CANCELED"", 0 AS DeductCredit, 0 AS DeductDebit " & _
              "FROM  ""JDT1"" T0 " & _
              "INNER JOIN ""OVTG"" T1  ON  T1.""Code"" = T0.""VatGroup"" " & _
              "INNER JOIN ""OJDT"" T2  ON  T2.""TransId"" = T0.""TransId"" " & _
              String.Format("WHERE T0.""{0}"" BETWEEN '", colDataTestata) & dataInizio.ToSql() & "' AND '" & dataFine.ToSql() & "' AND " & _
              " ((T0.""SourceLine"" <> -9 AND  T0.""SourceLine"" <> -12) OR T0.""SourceLine"" IS NULL) AND " & _
              " T0.""VatLine"" = 'Y' AND " & _
              " T1.""AcqstnRvrs"" <> 'Y' AND" & _
              " NOT (T0.""TaxType"" = -1 AND T0.""SourceLine"" IS NULL) AND" & _
              " (T1.""SplitPaymt"" <> 'Y' OR (T1.""SplitPaymt"" = 'Y' AND T0.""SourceLine"" = -7)) AND"

        ' Escludiamo le testate differimento IVA
        sql = sql & " T2.""DeferedTax"" <> 'Y' "

        ' The first branch reads the series from the OJDT header (DocSeries). The second branch
        ' reads it from the VAT view's Series.
        If soloSerieDefiniteNeiRegistri Then
            sql = sql & String.Format(" AND T2.""DocSeries"" IN ({0}) ", wherein)
        End If

        ' The first branch groups JDT1 VAT lines of non-reverse-charge groups, and keeps split
        ' payment lines only when SourceLine is -7. It returns constant 'N' for CANCELED and 0 for
        ' the deductible columns. Its rows therefore always get sign +1 in
        ' DataReaderToDtoLiquidazioneIva and add nothing to the deductible totals. Both branches
        ' must list their columns in the same order for UNION ALL.
        sql = sql & "GROUP BY T1.""Category"", T1.""IsEC"", T2.""Corisptivi"", T1.""AcqstnRvrs"", T0.""SourceLine"", T0.""DebCred"", T0.""TransType"", T2.""Series"", T1.""SplitPaymt"" "

        ' Credito e debito derivanti da documenti.
        sql = sql & vbCrLf & "UNION ALL" & vbCrLf

        ' Negates credit-side rows of the VAT view. For example, VatSum 22 with CrditDebit 'C'
        ' adds -22, and with 'D' adds +22. The same signed sum fills both the Credit and Debit
        ' columns, and the DeductSum columns get the same treatment.
        SegnoAcq = "CASE WHEN T0.""CrditDebit"" = 'C' THEN -1 ELSE 1 END * "

        ' The second branch keeps only non-deferred reverse-charge rows (IsAcq = 'Y') or split
        ' payment rows, so it covers what the first branch leaves out. The join on
        ' TransType/SrcObjType and CreatedBy/SrcObjAbs pairs each VAT view row with the journal
        ' entry created by its source document. SourceLine is fixed at 0 for these rows.
        sql = sql & "SELECT SUM(" & SegnoAcq & " T0.""VatSum"") AS Credit, SUM(" & SegnoAcq & " T0.""VatSum"") AS Debit, T0.""Category"", T0.""IsEC"", T1.""Corisptivi"", T0.""IsAcq"" AS AcqstnRvrs, 0 AS SourceLine, T0.""CrditDebit"" AS DebCred, T1.""TransType"", T0.""Series"", T0.""IsSplitPay"" AS ""SplitPaymt"", T0.""CANCELED"", SUM(" & SegnoAcq & " T0.""DeductSum"") AS DeductCredit, SUM(" & SegnoAcq & " T0.""DeductSum"") AS DeductDebit " & _
                    "FROM  ""B1_VatView"" T0  " & _
                    "INNER JOIN ""OJDT"" T1  " & _
                    "ON  T1.""TransType"" = T0.""SrcObjType""  And  T1.""CreatedBy"" = T0.""SrcObjAbs"" " & _
              String.Format("WHERE T0.""{0}"" BETWEEN '", colDataRiga) & dataInizio.ToSql() & "' AND '" & dataFine.ToSql() & "' AND " & _
              "(" & _
              "(T0.""IsAcq"" = 'Y' AND T0.""Isdeferred"" <> 'Y') OR " & _
              "(T0.""IsSplitPay"" = 'Y' AND (T0.""Isdeferred"" <> 'Y'))" & _
              ") "

        If soloSerieDefiniteNeiRegistri Then
            sql = sql & String.Format(" AND T0.""Series"" IN ({0}) ", wherein)
        End If

        ' CANCELED is part of the grouping, so cancelled document rows form their own groups. The
        ' mapper can then flip their sign as a whole.
        sql = sql & "GROUP BY T0.""Category"", T0.""IsEC"", T1.""Corisptivi"", T0.""IsAcq"", T0.""CrditDebit"", T1.""TransType"", T0.""Series"", T0.""IsSplitPay"", T0.""CANCELED"" "


        ' The recordset is read only after the query succeeds. On failure the full SQL travels
        ' with the LastSqlException, and the message names this method.
        Try
            recCalcolo = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        ' When the query returns no rows, EoF is true at once and the method returns an empty
        ' list, never Nothing.
        While Not recCalcolo.EoF
            item = DataReaderToDtoLiquidazioneIva(recCalcolo)
            liste.Add(item)

            recCalcolo.MoveNext()
        End While

        Return liste
    End Function

    ''' <summary>
    ''' Maps the current recordset row without moving the cursor; the caller's loop calls MoveNext.
    ''' A CANCELED value of 'C' makes Segno -1. That flips Credit, Debit and both deductible
    ''' amounts: a cancelled group summed to -22 by SegnoAcq becomes +22.
    ''' </summary>
    Private Shared Function DataReaderToDtoLiquidazioneIva(ByVal rec As SAPbobsCOM.Recordset) As DtoLiquidazioneIva
        Dim item As New DtoLiquidazioneIva()
        Dim f As SAPbobsCOM.Fields
        Dim Segno As Short


        f = rec.Fields

        If CStr(f.Item("CANCELED").Value) = "C" Then
            Segno = -1
        Else
            Segno = 1
        End If

        item.Credit = Segno * CDec(f.Item("Credit").Value)
        item.Debit = Segno * CDec(f.Item("Debit").Value)
        ' A Category other than 'I' or 'O' is not mapped, so item.Category keeps its default
        ' value.
        Select Case CStr(f.Item("Category").Value)
            Case "I"
                item.Category = DtoLiquidazioneIva.EnumCategoriaIva.Acquisti
            Case "O"
                item.Category = DtoLiquidazioneIva.EnumCategoriaIva.Vendite
        End Select
        ' Only the exact value "Y" gives True for these flags; "N", an empty string or any other
        ' code gives False.
        item.Corisptivi = IIf(CStr(f.Item("Corisptivi").Value) = "Y", True, False)
        item.AcqstnRvrs = IIf(CStr(f.Item("AcqstnRvrs").Value) = "Y", True, False)
        item.TransType = CStr(f.Item("TransType").Value)
        ' Rows from the document branch always carry 0 here. Rows from the journal branch carry
        ' JDT1's own SourceLine.
        item.SourceLine = CInt(f.Item("SourceLine").Value)
        item.Series = CInt(f.Item("Series").Value)            ' Per servire da report.
        ' RICORDATEVI CHE SE VI TROVATE CREDITI O DEBITI CON IL VALORE IN NEGATIVO: 
        ' fate attenzione, poichè alcuni crediti o debiti memorizzati nello storico, sono spesso al contrario 
        ' rispetto alla propria categoria di appartenenza.
        item.SplitPayment = IIf(CStr(f.Item("SplitPaymt").Value) = "Y", True, False)

        ' Imposta detraibile
        ' RICORDATEVI CHE SE VI TROVATE CREDITI O DEBITI CON IL VALORE IN NEGATIVO: 
        ' fate attenzione, poichè alcuni crediti o debiti memorizzati nello storico, sono spesso al contrario 
        ' rispetto alla propria categoria di appartenenza.
        item.CreditoDeducibile = Segno * CDec(f.Item("DeductCredit").Value)
        item.DebitoDeducibile = Segno * CDec(f.Item("DeductDebit").Value)


        f = Nothing

        Return item
    End Function

#End Region

#Region " CRUD "

    ''' <summary>
    ''' The year is inserted as integer text. The period is quoted with its single quotes doubled,
    ''' and a Nothing period becomes an empty string. When no row matches, the result is a
    ''' LiquidazioneIvaSconosciuta rather than Nothing. When several rows match, only the first one
    ''' is mapped.
    ''' </summary>
    Public Shared Function GetByKey(ByVal anno As Integer, ByVal periodo As String) As LiquidazioneIVA
        Dim rec As SAPbobsCOM.Recordset
        Dim sql As String

        sql = "SELECT * FROM ""@BRABENEX_LIQIVA"" WHERE ""U_Anno"" = " & anno.ToString() & " AND ""U_Periodo"" = '" & If(periodo, "").Replace("'", "''") & "'"

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        If rec.EoF Then
            Return New LiquidazioneIvaSconosciuta()
        End If

        Return DataReaderToClass(rec)
    End Function

    ''' <summary>
    ''' Lookup by the user table Code, quoted the same way as the period above. The not-found result
    ''' is the same LiquidazioneIvaSconosciuta.
    ''' </summary>
    Public Shared Function GetByKey(ByVal code As String) As LiquidazioneIVA
        Dim rec As SAPbobsCOM.Recordset
        Dim sql As String

        sql = "SELECT * FROM ""@BRABENEX_LIQIVA"" WHERE ""Code"" = '" & If(code, "").Replace("'", "''") & "'"

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        If rec.EoF Then
            Return New LiquidazioneIvaSconosciuta()
        End If

        Return DataReaderToClass(rec)
    End Function

    ''' <summary>
    ''' Ottiene l'ultima liquidazione iva, ordinando per anno e periodo.
    ''' Se le liquidazioni iva non sono presenti, restituisce <see cref="LiquidazioneIvaSconosciuta"/>.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetLast() As LiquidazioneIVA
        ' Passing Nothing makes _GetLast omit the WHERE clause, so the latest settlement across
        ' all years is returned.
        Dim rec As SAPbobsCOM.Recordset = _GetLast(Nothing)

        If rec.EoF Then
            Return New LiquidazioneIvaSconosciuta()
        End If

        Return DataReaderToClass(rec)
    End Function

    ''' <summary>
    ''' Ottiene l'ultima liquidazione iva, ordinando per anno e periodo, dell'anno indicato.
    ''' Se le liquidazioni iva non sono presenti, restituisce <see cref="LiquidazioneIvaSconosciuta"/>.
    ''' </summary>
    ''' <param name="anno"></param>
    ''' <returns></returns>
    Public Shared Function GetLast(ByVal anno As Integer) As LiquidazioneIVA
        ' Wrapping the year in a Nullable makes _GetLast add the U_Anno filter, so only that
        ' year's rows compete for TOP 1.
        Dim rec As SAPbobsCOM.Recordset = _GetLast(New Integer?(anno))

        If rec.EoF Then
            Return New LiquidazioneIvaSconosciuta()
        End If

        Return DataReaderToClass(rec)
    End Function

    ' Clausola where di base.
    Private Shared Function _GetLast(ByVal anno As Integer?) As SAPbobsCOM.Recordset
        ' Rows sort by year descending, then by period text descending, with 'AAA' compared as
        ' 'ZZZ'. For periods '03' and 'AAA' in the same year, '03' is compared against 'ZZZ', so
        ' the 'AAA' row sorts first and TOP 1 returns it.
        Dim sql As String

        ' ORDINE DECRESCENTE PER PERIODO:
        '   'AAA' è il mese 13, da considerare nel sort in 'Z'.

        sql = "SELECT TOP 1 * FROM ""@BRABENEX_LIQIVA"" " & If(anno.HasValue, String.Format("WHERE ""U_Anno"" = {0} ", anno.Value), "") & _
              "ORDER BY ""U_Anno"" DESC, CASE ""U_Periodo"" WHEN 'AAA' THEN 'ZZZ' ELSE ""U_Periodo"" END DESC"

        ' Returns the recordset unread; each caller checks EoF itself before mapping. The error
        ' message here names _GetLast, not the public caller.
        Try
            Return B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
    End Function

    ''' <summary>
    ''' Ricerca le registrazioni effettuate in un anno.
    ''' </summary>
    ''' <param name="anno"></param>
    ''' <returns></returns>
    Public Shared Function GetByAnno(ByVal anno As Integer) As IList(Of LiquidazioneIVA)
        ' No ORDER BY is applied, so rows arrive in the database's order. A year with no
        ' settlements gives an empty list.
        Dim sql As String
        Dim rec As SAPbobsCOM.Recordset
        Dim lista As New List(Of LiquidazioneIVA)

        sql = "SELECT * FROM ""@BRABENEX_LIQIVA"" " & _
              String.Format("WHERE ""U_Anno"" = {0}", anno)

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        While Not rec.EoF
            lista.Add(DataReaderToClass(rec))
            rec.MoveNext()
        End While

        Return lista
    End Function

    ''' <summary>
    ''' Maps the current row only and leaves the cursor where it is. GetByAnno advances it between
    ''' calls. Crea also writes columns such as U_SommaD, U_TotImpD and U_PlafondResiduo, but those
    ''' are not read back here.
    ''' </summary>
    Private Shared Function DataReaderToClass(ByVal rec As SAPbobsCOM.Recordset) As LiquidazioneIVA
        Dim item As New LiquidazioneIVA()
        Dim tmp As DateTime
        Dim f As SAPbobsCOM.Fields

        f = rec.Fields

        item.Id = f.Item("Code").Value.ToString()
        item.Periodo = f.Item("U_Periodo").Value.ToString()
        ' MapHelper turns the stored code into EnumTipoDataIVA; Crea writes it back with
        ' MapHelper.TipoDataIvaToString.
        item.TipoData = MapHelper.StringToTipoDataIva(CStr(f.Item("U_TipoData").Value))
        item.Anno = CInt(f.Item("U_Anno").Value)
        item.PaginaIniziale = CInt(f.Item("U_PaginaInizio").Value)
        item.PaginaFinale = CInt(f.Item("U_PaginaFine").Value)

        item.IvaVenditeDebito = CDec(f.Item("U_IvaVenditeD").Value)
        item.IvaVenditeCredito = CDec(f.Item("U_IvaVenditeC").Value)
        item.ScissionePagamentiCredito = CDec(f.Item("U_ScissionePagC").Value)
        item.IvaVenditeDifferitaDebito = CDec(f.Item("U_IvaVenditeDiffD").Value)
        item.IvaVenditeDifferitaCredito = CDec(f.Item("U_IvaVenditeDiffC").Value)
        item.IvaCorrispettiviDebito = CDec(f.Item("U_IvaCorrispettiviD").Value)
        item.IvaCorrispettiviCredito = CDec(f.Item("U_IvaCorrispettiviC").Value)
        item.IvaAcquistiDebito = CDec(f.Item("U_IvaAcquistiD").Value)
        item.IvaAcquistiCredito = CDec(f.Item("U_IvaAcquistiC").Value)
        item.IvaAcquistiDifferitaDebito = CDec(f.Item("U_IvaAcquistiDiffD").Value)
        item.IvaAcquistiDifferitaCredito = CDec(f.Item("U_IvaAcquistiDiffC").Value)
        item.IvaAutofattureCeeDebito = CDec(f.Item("U_IvaAutofattCeeD").Value)
        item.IvaAutofattureCeeCredito = CDec(f.Item("U_IvaAutofattCeeC").Value)
        item.IvaAutofattureDebito = CDec(f.Item("U_IvaAutofattD").Value)
        item.IvaAutofattureCredito = CDec(f.Item("U_IvaAutofattC").Value)

        item.IvaArt74Debito = CDec(f.Item("U_IvaArt74D").Value)
        item.IvaArt74Credito = CDec(f.Item("U_IvaArt74C").Value)

        item.IvaReverseChargeDebito = CDec(f.Item("U_IvaRevChaD").Value)
        item.IvaReverseChargeCredito = CDec(f.Item("U_IvaRevChaC").Value)

        item.ErroreMesePrecedenteDebito = CDec(f.Item("U_ErroreMesePrecD").Value)
        item.ErroreMesePrecedenteCredito = CDec(f.Item("U_ErroreMesePrecC").Value)

        item.MesePrecedenteCredito = CDec(f.Item("U_MesePrecC").Value)
        item.NonPagatoMesePrecedenteDebito = CDec(f.Item("U_NonPagatoMesePrecD").Value)

        item.AnnoPrecedenteCredito = CDec(f.Item("U_AnnoPrecC").Value)
        item.AccontoVersatoCredito = CDec(f.Item("U_AccontoVersatoC").Value)
        item.VariazioniDebito = CDec(f.Item("U_VariazioniD").Value)
        item.VariazioniCredito = CDec(f.Item("U_VariazioniC").Value)
        item.DescrizioneVariazioni = CStr(f.Item("U_DescVariazioni").Value)

        item.RimborsoCompensazioneDebito = CDec(f.Item("U_RimbCompD").Value)
        item.PercInteresseTrimestrale = CDec(f.Item("U_PercInteresseTrim").Value)
        item.ImportoPagato = CDec(f.Item("U_ImportoPagato").Value)
        ' The stored payment date is kept only when AddOn.DateIsNotNull accepts it; otherwise
        ' DataPagamento keeps its initial value.
        tmp = CDate(f.Item("U_DataPagamento").Value)
        If AddOn.DateIsNotNull(tmp) Then item.DataPagamento = tmp
        item.MotivoPagamento = CStr(f.Item("U_MotivoPagamento").Value)
        item.UfficioImposte = CStr(f.Item("U_UfficioImposte").Value)
        item.ModalitaPagamento = CStr(f.Item("U_ModalitaPagamento").Value)

        item.PlafondIniziale = CDec(f.Item("U_PlafondIniziale").Value)
        item.PlafondValoreAcquisti = CDec(f.Item("U_PlafondValAcq").Value)
        item.PlafondValoreAcquistiGruppoIva1 = CDec(f.Item("U_PlafondValGrp1").Value)
        item.PlafondValoreAcquistiGruppoIva2 = CDec(f.Item("U_PlafondValGrp2").Value)
        ' An unrecognised or empty code maps to NessunValore rather than failing.
        item.PlafondDataCalcolo = StringToDataCalcoloPlafond(CStr(f.Item("U_DataCalcoloPlafond").Value))

        item.Avvisi = CStr(f.Item("U_Avvisi").Value)

        Return item
    End Function

    ''' <summary>
    ''' Inverse of DataCalcoloPlafondToString for "R" and "D". Any other string, including an empty
    ''' one, gives NessunValore.
    ''' </summary>
    Private Shared Function StringToDataCalcoloPlafond(ByVal value As String) As LiquidazioneIVA.EnumDataCalcoloPlafond
        Select Case value
            Case "R"
                Return LiquidazioneIVA.EnumDataCalcoloPlafond.UltimoRispostoMesePrecedente
            Case "D"
                Return LiquidazioneIVA.EnumDataCalcoloPlafond.UltimoDichiarato
            Case Else
                Return LiquidazioneIVA.EnumDataCalcoloPlafond.NessunValore
        End Select
    End Function

    ''' <summary>
    ''' Unlike the reader, this writer has no code for NessunValore and throws. A settlement read
    ''' with NessunValore therefore makes Crea fail when it reaches this call.
    ''' </summary>
    Private Shared Function DataCalcoloPlafondToString(ByVal value As LiquidazioneIVA.EnumDataCalcoloPlafond) As String
        Select Case value
            Case LiquidazioneIVA.EnumDataCalcoloPlafond.UltimoRispostoMesePrecedente
                Return "R"
            Case LiquidazioneIVA.EnumDataCalcoloPlafond.UltimoDichiarato
                Return "D"
            Case Else
                Throw New ApplicationException(String.Format("DataCalcoloPlafond {0} non supportato.", value.ToString()))
        End Select
    End Function

    ''' <summary>
    ''' Restituisce la tringa dei numeri di serie, da utilizzare in una where IN, ottenuta dai registri iva attivi alla data.
    ''' </summary>
    ''' <param name="registriAttivi"></param>
    ''' <returns></returns>
    Private Shared Function GetWhereInSerieDaRegistri(ByVal registriAttivi As IList(Of RegistroIvaDefinizione)) As String
        ' Flattens the series of every register and drops duplicates while keeping first-seen
        ' order. Registers with series {10, 12} and {12, 15} give "10,12,15". An empty register
        ' list gives an empty string.
        Dim series As IEnumerable(Of Integer)

        ' Estraggo le serie da tutti i registri attivi.
        ' Uso la distinct dato che potrebbero esserci delle duplicazioni, che non fanno male, ma ingigantiscono la stringa.
        series = (From RegDef In registriAttivi _
                 From RegSerie In RegDef.Series _
                 Select RegSerie.Serie).Distinct()

        Return String.Join(",", series)
    End Function

#End Region

#Region " Mapping e real-time code (BusinessObject) "

    ''' <summary>
    ''' AssegnaId runs first so that Code is set before any property is written. Decimal amounts go
    ''' through CDbl, and optional strings are written only when not blank. U_DataPagamento is
    ''' written only when DataPagamento has a value; every other field is always written.
    ''' </summary>
    Public Shared Sub Crea(ByVal liqIva As LiquidazioneIVA)
        AssegnaId(liqIva)

        ' Udt come object.
        Dim gsService As SAPbobsCOM.GeneralService = DataContextBase.Company.GetCompanyService().GetGeneralService("BRABENEX_LiqIva")
        ' Gets a fresh data object for the "BRABENEX_LiqIva" general service. It is filled field
        ' by field and committed only by the Add at the end.
        Dim gsDataSrv As SAPbobsCOM.GeneralData = gsService.GetDataInterface(SAPbobsCOM.GeneralServiceDataInterfaces.gsGeneralData)

        gsDataSrv.SetProperty("Code", liqIva.Id)
        gsDataSrv.SetProperty("U_Periodo", liqIva.Periodo)
        gsDataSrv.SetProperty("U_Anno", liqIva.Anno)
        gsDataSrv.SetProperty("U_PaginaInizio", liqIva.PaginaIniziale)
        gsDataSrv.SetProperty("U_PaginaFine", liqIva.PaginaFinale)

        gsDataSrv.SetProperty("U_IvaVenditeD", CDbl(liqIva.IvaVenditeDebito))
        gsDataSrv.SetProperty("U_IvaVenditeC", CDbl(liqIva.IvaVenditeCredito))

        gsDataSrv.SetProperty("U_IvaVenditeDiffD", CDbl(liqIva.IvaVenditeDifferitaDebito))
        gsDataSrv.SetProperty("U_IvaVenditeDiffC", CDbl(liqIva.IvaVenditeDifferitaCredito))

        gsDataSrv.SetProperty("U_IvaCorrispettiviD", CDbl(liqIva.IvaCorrispettiviDebito))
        gsDataSrv.SetProperty("U_IvaCorrispettiviC", CDbl(liqIva.IvaCorrispettiviCredito))

        gsDataSrv.SetProperty("U_IvaAcquistiD", CDbl(liqIva.IvaAcquistiDebito))
        gsDataSrv.SetProperty("U_IvaAcquistiC", CDbl(liqIva.IvaAcquistiCredito))

        gsDataSrv.SetProperty("U_IvaAcquistiDiffD", CDbl(liqIva.IvaAcquistiDifferitaDebito))
        gsDataSrv.SetProperty("U_IvaAcquistiDiffC", CDbl(liqIva.IvaAcquistiDifferitaCredito))

        gsDataSrv.SetProperty("U_IvaAutofattCeeD", CDbl(liqIva.IvaAutofattureCeeDebito))
        gsDataSrv.SetProperty("U_IvaAutofattCeeC", CDbl(liqIva.IvaAutofattureCeeCredito))

        gsDataSrv.SetProperty("U_IvaAutofattD", CDbl(liqIva.IvaAutofattureDebito))
        gsDataSrv.SetProperty("U_IvaAutofattC", CDbl(liqIva.IvaAutofattureCredito))

        gsDataSrv.SetProperty("U_ErroreMesePrecD", CDbl(liqIva.ErroreMesePrecedenteDebito))
        gsDataSrv.SetProperty("U_ErroreMesePrecC", CDbl(liqIva.ErroreMesePrecedenteCredito))

        gsDataSrv.SetProperty("U_MesePrecC", CDbl(liqIva.MesePrecedenteCredito))
        gsDataSrv.SetProperty("U_NonPagatoMesePrecD", CDbl(liqIva.NonPagatoMesePrecedenteDebito))

        gsDataSrv.SetProperty("U_AnnoPrecC", CDbl(liqIva.AnnoPrecedenteCredito))
        gsDataSrv.SetProperty("U_AccontoVersatoC", CDbl(liqIva.AccontoVersatoCredito))

        gsDataSrv.SetProperty("U_VariazioniD", CDbl(liqIva.VariazioniDebito))
        gsDataSrv.SetProperty("U_VariazioniC", CDbl(liqIva.VariazioniCredito))
        If Not String.IsNullOrWhiteSpace(liqIva.DescrizioneVariazioni) Then gsDataSrv.SetProperty("U_DescVariazioni", liqIva.DescrizioneVariazioni)

        gsDataSrv.SetProperty("U_PercInteresseTrim", CDbl(liqIva.PercInteresseTrimestrale))
        If Not String.IsNullOrWhiteSpace(liqIva.Avvisi) Then gsDataSrv.SetProperty("U_Avvisi", liqIva.Avvisi)
        gsDataSrv.SetProperty("U_ImportoPagato", CDbl(liqIva.ImportoPagato))
        If liqIva.DataPagamento.HasValue Then gsDataSrv.SetProperty("U_DataPagamento", liqIva.DataPagamento)
        If Not String.IsNullOrWhiteSpace(liqIva.MotivoPagamento) Then gsDataSrv.SetProperty("U_MotivoPagamento", liqIva.MotivoPagamento)
        If Not String.IsNullOrWhiteSpace(liqIva.UfficioImposte) Then gsDataSrv.SetProperty("U_UfficioImposte", liqIva.UfficioImposte)
        If Not String.IsNullOrWhiteSpace(liqIva.ModalitaPagamento) Then gsDataSrv.SetProperty("U_ModalitaPagamento", liqIva.ModalitaPagamento)

        gsDataSrv.SetProperty("U_PlafondIniziale", CDbl(liqIva.PlafondIniziale))
        gsDataSrv.SetProperty("U_PlafondValAcq", CDbl(liqIva.PlafondValoreAcquisti))
        gsDataSrv.SetProperty("U_PlafondValGrp1", CDbl(liqIva.PlafondValoreAcquistiGruppoIva1))
        gsDataSrv.SetProperty("U_PlafondValGrp2", CDbl(liqIva.PlafondValoreAcquistiGruppoIva2))
        gsDataSrv.SetProperty("U_IvaArt74D", CDbl(liqIva.IvaArt74Debito))
        gsDataSrv.SetProperty("U_IvaArt74C", CDbl(liqIva.IvaArt74Credito))

        ' This call throws for NessunValore before Add runs, so nothing is added. The object's Id
        ' has already been replaced by AssegnaId by then.
        gsDataSrv.SetProperty("U_DataCalcoloPlafond", DataCalcoloPlafondToString(liqIva.PlafondDataCalcolo))

        gsDataSrv.SetProperty("U_IvaRevChaD", CDbl(liqIva.IvaReverseChargeDebito))                    ' Credito e debito IVA da Reverse charge generalizzato.
        gsDataSrv.SetProperty("U_IvaRevChaC", CDbl(liqIva.IvaReverseChargeCredito))
        gsDataSrv.SetProperty("U_ScissionePagC", CDbl(liqIva.ScissionePagamentiCredito))
        gsDataSrv.SetProperty("U_RimbCompD", CDbl(liqIva.RimborsoCompensazioneDebito))                ' Rimborso da compensazione.
        gsDataSrv.SetProperty("U_TipoData", MapHelper.TipoDataIvaToString(liqIva.TipoData))            ' Tipo data (data registrazione o data registrazione ai fini Iva).

        ' Totals from the LiquidazioneIVA properties are stored from here on; DataReaderToClass
        ' does not read them back.
        gsDataSrv.SetProperty("U_SommaD", CDbl(liqIva.SommaDebito))
        gsDataSrv.SetProperty("U_SommaC", CDbl(liqIva.SommaCredito))

        gsDataSrv.SetProperty("U_ImpIntTrim", CDbl(liqIva.ImportoInteresseTrimestraleDebito))
        gsDataSrv.SetProperty("U_TotImpD", CDbl(liqIva.TotaleImpostaDebito))
        gsDataSrv.SetProperty("U_TotImpC", CDbl(liqIva.TotaleImpostaCredito))
        gsDataSrv.SetProperty("U_PlafondResiduo", CDbl(liqIva.PlafondResiduo))

        ' Adds the record through the general service. Errors raised by the service are not caught
        ' here.
        gsService.Add(gsDataSrv)
    End Sub

    ''' <summary>
    ''' Always replaces any existing Id with the next code from UserTableDM.GetNextCodice for the
    ''' table. An Id set by a caller before Crea is therefore overwritten.
    ''' </summary>
    Public Shared Sub AssegnaId(ByVal liqIva As LiquidazioneIVA)
        Dim codice As String

        ' In realtà non dovrebbe essere utilizzato mai l'autokey,
        ' ma manteniamo questo codice nel caso.
        codice = UserTableDM.GetNextCodice("@BRABENEX_LIQIVA")

        liqIva.Id = codice
    End Sub

#End Region

    ''' <summary>
    ''' DAL per il report RiepilogoIva.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RiepilogoIva

        ''' <summary>
        ''' Runs the summary query and copies each row into the RiepilogoIva table of a new
        ''' DsRptLiquidazioneIVA. With siNoInvertiCrediti at 1, the multiplications leave amounts
        ''' exactly as the query returns them.
        ''' </summary>
        Public Shared Function GetDataSetRiepilogoIva(ByVal daData As Date, ByVal aData As Date, ByVal soloSerieDefiniteNeiRegistriIva As Boolean, ByVal suddividiPerRegistroIva As Boolean, ByVal soloCodiciIvaConRegistrazioni As Boolean, ByVal soloCodiciIvaAttivi As Boolean, ByVal escludiCodiciIvaPerLiquidazioneTrimestrale As Boolean, ByVal tipoData As EnumTipoDataIVA, ByVal registriAttivi As IList(Of RegistroIvaDefinizione)) As DsRptLiquidazioneIVA
            Dim sql As String = ""
            Dim recRiepilogoIva As SAPbobsCOM.Recordset
            Dim dsCurrency As New DsRptLiquidazioneIVA()
            Dim dtCurrency As DsRptLiquidazioneIVA.RiepilogoIvaDataTable
            Dim rowCurrency As DsRptLiquidazioneIVA.RiepilogoIvaRow
            Dim siNoInvertiCrediti As Integer = 1  '* negativo per i report

            ' Rows added to dtCurrency belong to dsCurrency, which is the dataset returned at the
            ' end.
            dtCurrency = dsCurrency.RiepilogoIva

            sql = BuildRiepilogoIvaSql(daData, aData, soloSerieDefiniteNeiRegistriIva, suddividiPerRegistroIva, soloCodiciIvaConRegistrazioni, escludiCodiciIvaPerLiquidazioneTrimestrale, tipoData, registriAttivi)
            Try

                ' The Try covers both running the query and reading every row, so a failure while
                ' mapping is also reported as a LastSqlException with the SQL.
                recRiepilogoIva = B1Helper.ExecuteQuery(sql)

                While Not recRiepilogoIva.EoF

                    Dim importoBase As Decimal = siNoInvertiCrediti * CDec(recRiepilogoIva.Fields.Item("ImportoBase").Value)
                    Dim importoIva As Decimal = siNoInvertiCrediti * CDec(recRiepilogoIva.Fields.Item("TotIVA").Value)
                    Dim Inactive As String = CStr(recRiepilogoIva.Fields.Item("Inactive").Value)

                    ' With soloCodiciIvaConRegistrazioni, rows whose base and VAT both net to zero
                    ' are dropped. With soloCodiciIvaAttivi, an inactive code is dropped only when
                    ' both amounts are zero, so an inactive code that still has movements stays in
                    ' the report. The MoveNext before Continue While is required, or the loop
                    ' would re-read the same row forever.
                    If (soloCodiciIvaConRegistrazioni AndAlso importoBase = Decimal.Zero AndAlso importoIva = Decimal.Zero) OrElse
                        (soloCodiciIvaAttivi AndAlso Inactive = "Y" AndAlso importoBase = Decimal.Zero AndAlso importoIva = Decimal.Zero) Then
                        recRiepilogoIva.MoveNext()
                        Continue While
                    End If

                    rowCurrency = dtCurrency.NewRiepilogoIvaRow
                    rowCurrency.Category = CStr(recRiepilogoIva.Fields.Item("Category").Value)
                    rowCurrency.Code = CStr(recRiepilogoIva.Fields.Item("Code").Value)
                    rowCurrency.Name = CStr(recRiepilogoIva.Fields.Item("Name").Value)
                    rowCurrency.AcqstnRvrs = CStr(recRiepilogoIva.Fields.Item("AcqstnRvrs").Value)
                    rowCurrency.IsEc = CStr(recRiepilogoIva.Fields.Item("IsEc").Value)
                    rowCurrency.VatPercent = CDec(recRiepilogoIva.Fields.Item("VatPercent").Value)
                    rowCurrency.Inactive = Inactive
                    rowCurrency.ImportoBase = importoBase
                    rowCurrency.TotIVA = importoIva

                    ' Category "1" is the first UNION branch (sales and reverse charge). Those
                    ' rows get a null deductible tax; only category "2" rows carry
                    ' ImpostaDetraibile.
                    If rowCurrency.Category = "1" Then      '* Credito
                        rowCurrency.SetImpostaDetraibileNull()
                    Else
                        rowCurrency.ImpostaDetraibile = siNoInvertiCrediti * CDec(recRiepilogoIva.Fields.Item("ImpostaDetraibile").Value)
                    End If

                    ' Registro iva.
                    rowCurrency.NomeRegistroIVA = CStr(recRiepilogoIva.Fields.Item("NomeRegistroIVA").Value)

                    ' Each kept row is added once, so the table matches the filtered query rows
                    ' one to one.
                    dtCurrency.AddRiepilogoIvaRow(rowCurrency)

                    recRiepilogoIva.MoveNext()
                End While

            Catch ex As Exception
                Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
            End Try

            Return dsCurrency
        End Function

        ''' <summary>
        ''' Composes the same inner subquery twice, replacing the '§§' placeholder with "1" or "2".
        ''' Each copy gets its own category filter, and the two are joined with UNION ALL. The
        ''' placeholder drives the literal Category value, the sign CASE and the register-type
        ''' choice in the register subquery.
        ''' </summary>
        Private Shared Function BuildRiepilogoIvaSql(ByVal daData As Date, ByVal aData As Date, ByVal soloSerieDefiniteNeiRegistriIva As Boolean, ByVal suddividiPerRegistroIva As Boolean, ByVal soloCodiciIvaConRegistrazioni As Boolean, ByVal escludiCodiciIvaPerLiquidazioneTrimestrale As Boolean, ByVal tipoData As EnumTipoDataIVA, ByVal registriAttivi As IList(Of RegistroIvaDefinizione)) As String
            Dim sql As String = ""
            Dim whereSerie As String = ""
            Dim colSerieRegistro As String
            Dim whereCodiceIVA As String = ""
            Dim colDataIva As String = ""
            Dim joinType As String = ""
            Dim sqlSegno As String
            Dim sqlInner As String
            Dim sqlGroup As String

            ' Without register splitting, every row gets a NULL register name. The GROUP BY on
            ' NomeRegistroIVA then collapses all rows of a code into one.
            colSerieRegistro = "NULL AS ""NomeRegistroIVA"""

            ' Only these two enum values set the date column used in the BETWEEN filter of the
            ' inner subquery.
            Select Case tipoData
                Case EnumTipoDataIVA.DataRegistrazione
                    colDataIva = "DocDate"                  ' Essendo una testata, sempre DocDate.

                Case EnumTipoDataIVA.DataRegistrazionePIVA
                    colDataIva = "VatDate"                  ' Sia testate sia righe.
            End Select

            ' Se attivo filtro sui registri, mette in join solo le registrazioni con serie specifiche abilitate, altrimenti tutte le serie.
            ' ( includendo anche le righe senza registrazione (sulle quali le colonne saranno nulle e quindi escluse)
            If soloSerieDefiniteNeiRegistriIva Then
                ' With series "10,12" this produces " AND (T0."AbsEntry" IS NULL OR T0."Series" IN
                ' (10,12))". Rows with no AbsEntry are kept whatever their series.
                whereSerie &= String.Format(" OR T0.""Series"" IN ({0})", GetWhereInSerieDaRegistri(registriAttivi))

                If whereSerie <> "" Then whereSerie = " AND (T0.""AbsEntry"" IS NULL " & whereSerie & ")"

                ' Anche se con sconto a pié di doc.
                If suddividiPerRegistroIva Then
                    ' Correlated subquery that picks, for each VAT row, the name of a non-obsolete
                    ' register containing its series. After substitution, branch "1" matches
                    ' register types V, Z and I, and branch "2" matches A, Y and I.
                    colSerieRegistro = "(SELECT RD.""Name"" FROM ""@BRABENEX_REGIVASERIE"" SE INNER JOIN ""@BRABENEX_REGIVADEF"" RD ON SE.""Code"" = RD.""Code"" WHERE SE.""U_Serie"" = T0.""Series"" " & _
                                            "  AND (('§§' = '2' AND RD.""U_Tipo"" IN ('A', 'Y', 'I')) OR ('§§' = '1' AND RD.""U_Tipo"" IN ('V', 'Z', 'I'))) " & _
                                            " AND (""RD"".""U_Obsoleto"" IS NULL OR ""RD"".""U_Obsoleto"" <> 'Y')) AS ""NomeRegistroIVA"" "

                End If
            End If

            ' Se attivo, mostra solo le righe che hanno avuto registrazioni documenti in quel periodo.
            If soloCodiciIvaConRegistrazioni Then
                ' INNER JOIN keeps only VAT codes that have matching rows in the period. LEFT
                ' OUTER JOIN keeps every OVTG code, with NULL sums for codes without rows.
                joinType = "INNER JOIN"
            Else
                joinType = "LEFT OUTER JOIN"
            End If

            ' Sign for each VAT row, worked through the placeholder. In branch "1", reverse-charge
            ' rows give -1 for CrditDebit 'C' and +1 otherwise. All other rows give +1 for 'C' and
            ' -1 otherwise. The result is negated again when CANCELED is 'C'. So an uncancelled
            ' branch "2" row with 'D' gets -1, and the same row cancelled gets +1.
            sqlSegno = "(CASE T0.""CANCELED"" WHEN 'C' THEN -1 ELSE 1 END) * " & vbCrLf & _
                       "(CASE WHEN '§§' = '1' AND T0.""IsAcq"" = 'Y' THEN (CASE T0.""CrditDebit"" WHEN 'C' THEN -1 ELSE 1 END) ELSE (CASE T0.""CrditDebit"" WHEN 'C' THEN 1 ELSE -1 END) END) AS ""Segno"","

            ' Il temp join.
            sqlInner = "SELECT '§§' AS ""Category"", T1.""Code"", T1.""Name"", T1.""AcqstnRvrs"", T1.""IsEC"", T1.""Rate"" AS ""VatPercent"", T1.""Inactive"", " & vbCrLf & _
                  "       SUM(VAT.""Segno"" * VAT.""ImportoBase"") AS ""ImportoBase"", SUM(VAT.""Segno"" * VAT.""TotIVA"") AS ""TotIVA"", " & vbCrLf & _
                  "       SUM(VAT.""Segno"" * VAT.""ImpostaDetraibile"") AS ""ImpostaDetraibile"", VAT.""NomeRegistroIVA"" " & vbCrLf & _
                  "FROM ""OVTG"" T1" & vbCrLf & _
                  joinType & vbCrLf & _
                  "(" & vbCrLf & _
                  "SELECT T0.""Code"" AS ""CodiceIVA"", " & vbCrLf & _
                   sqlSegno & vbCrLf & _
                  "       T0.""BaseSum"" AS ""ImportoBase"", T0.""VatSum"" AS ""TotIVA"", " & vbCrLf & _
                  "       T0.""DeductSum"" - T0.""EqSum"" AS ""ImpostaDetraibile"", " & colSerieRegistro & vbCrLf & _
                  "FROM ""B1_VatView"" T0" & vbCrLf & _
                  "WHERE " & vbCrLf & _
                  "( " & vbCrLf & _
                  "   T0.""Isdeferred"" = 'N' " & vbCrLf & _
                  "   OR (T0.""Isdeferred"" = 'Y' AND T0.""SrcObjType"" IN ('13', '18', '203', '204', '14', '19')) " & vbCrLf & _
                  ")  " & vbCrLf & _
                  String.Format("AND T0.""{0}"" BETWEEN '", colDataIva) & daData.ToSql() & "' AND '" & aData.ToSql() & "'" & vbCrLf & _
                  whereSerie & vbCrLf & _
                  ") VAT" & vbCrLf & _
                  "ON T1.""Code"" = VAT.""CodiceIVA""" & vbCrLf

            ' A NULL in the OVTG user field counts as not excluded; only codes explicitly marked
            ' otherwise drop out.
            If escludiCodiciIvaPerLiquidazioneTrimestrale Then
                whereCodiceIVA = " AND (T1.""U_BRABENEX_EsclLiqIva"" = 'N' OR T1.""U_BRABENEX_EsclLiqIva"" IS NULL)"
            End If

            ' Grouping by NomeRegistroIVA gives one row per code and register when register
            ' splitting is on.
            sqlGroup = "GROUP BY T1.""Code"", T1.""Name"", T1.""AcqstnRvrs"", T1.""IsEC"", T1.""Rate"", T1.""Inactive"", VAT.""NomeRegistroIVA"" " & vbCrLf


            ' Compongo il codice per Acquisti/Vendite e Crediti/Debiti.
            sql = sql & sqlInner.Replace("§§", "1") & vbCrLf & _
                  "WHERE (T1.""Category"" = 'O' OR T1.""AcqstnRvrs"" = 'Y')" & whereCodiceIVA & vbCrLf & _
                  sqlGroup & vbCrLf

            ' The first branch selects codes with Category 'O' or AcqstnRvrs 'Y', and the second
            ' selects Category 'I'. A reverse-charge purchase code can therefore give a row in
            ' each branch, once as category "1" and once as "2".
            sql &= "UNION ALL" & vbCrLf

            sql = sql & sqlInner.Replace("§§", "2") & vbCrLf & _
                  "WHERE T1.""Category"" = 'I'" & whereCodiceIVA & vbCrLf & _
                  sqlGroup & vbCrLf


            ' Assigning to the function name sets the return value that the caller executes.
            BuildRiepilogoIvaSql = sql
        End Function

    End Class

End Class
