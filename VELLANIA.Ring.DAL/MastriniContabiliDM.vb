' Loads journal-entry lines from SAP Business One for a range of account or business-partner codes
' and a date window into a typed report dataset, then adds an opening balance for each code found.
' GetDataSetMastriniContabili drives the flow: FillDataTableMastrini runs the detail query built
' by BuildSqlMastrini, and only if rows come back does FillDataTableSaldiIniziali total everything
' posted before the window. Both queries use BuildWhereBPoConti and BuildWhereSerie, so the detail
' and the opening balances apply the same partner-or-account filter and the same series filter.
' The two events are Shared, so every subscriber sees progress from every call in the process.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Utils
Imports System.Data.SqlTypes

''' <summary>
''' Serves only as a container for the nested report class and holds no members of its own.
''' </summary>
Public Class MastriniContabiliDM


    ''' <summary>
    ''' Has no instance state: every member is Shared, and each call builds and fills its own
    ''' dataset.
    ''' </summary>
    Public Class StampaMastriniContabili


        ''' <summary>
        ''' Raised after each detail row is added, with the rows loaded so far and the recordset's
        ''' RecordCount as the total, so a caller can drive a progress bar.
        ''' </summary>
        Public Shared Event RigaCaricata(righeCaricate As Long, righeTotali As Long)
        ''' <summary>
        ''' Raised once with (0, 0) before the opening-balance query runs, then once per loaded row
        ''' with the same loaded/total pair as RigaCaricata.
        ''' </summary>
        Public Shared Event RigaSaldiInizialiCaricata(righeCaricate As Long, righeTotali As Long)

        ''' <summary>
        ''' daData is an inclusive lower bound and aData an optional inclusive upper bound. The code
        ''' range is an inclusive string BETWEEN. An empty listaIdSerie means no series filter, but
        ''' the list must not be Nothing because BuildWhereSerie calls Any on it.
        ''' </summary>
        Public Shared Function GetDataSetMastriniContabili(daData As DateTime, aData As DateTime?, codiceBpContoDa As String, codiceBpContoA As String, SoloPartiteAperte As Boolean, businessPartners As Boolean, listaIdSerie As IList(Of Integer)) As DsRptMastriniContabili

            Dim result As New DsRptMastriniContabili()

            Dim tabellaMastriniContabili As DsRptMastriniContabili.MastriniContabiliDataTable = result.MastriniContabili
            FillDataTableMastrini(tabellaMastriniContabili, daData, aData, codiceBpContoDa, codiceBpContoA, SoloPartiteAperte, businessPartners, listaIdSerie)

            ' Opening balances are computed only for codes that have movements inside the window.
            ' A code with an earlier balance but no lines in the period gets neither detail rows
            ' nor an opening-balance row.
            If result.MastriniContabili.Rows.Count > 0 Then

                'Ricavo elenco conti bp presenti nel risultato
                Dim elencoContiBp As IEnumerable(Of String) = result.MastriniContabili.Select(Function(r) r.ShortName).Distinct()

                'Coinvolge la tabella dei saldi iniziali
                Dim tabellaSaldiIniziali As DsRptMastriniContabili.SaldiInizialiDataTable = result.SaldiIniziali
                ' daData is passed as an exclusive upper bound here, so the opening balances cover
                ' exactly the postings before the first date the detail query includes.
                FillDataTableSaldiIniziali(tabellaSaldiIniziali, elencoContiBp, daData, businessPartners, listaIdSerie)

            End If

            Return result

        End Function

        ''' <summary>
        ''' Copies each recordset row into a typed row, column by column. Each field's IsNull flag
        ''' decides between the typed Set...Null method and assigning Value, so database nulls
        ''' become DBNull in the DataTable. The assignments from Object rely on late-bound
        ''' conversion, so a type mismatch surfaces as an exception, which the Catch wraps.
        ''' </summary>
        Private Shared Sub FillDataTableMastrini(ByRef dt As DsRptMastriniContabili.MastriniContabiliDataTable, daData As DateTime, aData As DateTime?, codiceBpContoDa As String, codiceBpContoA As String, SoloPartiteAperte As Boolean, businessPartners As Boolean, listaIdSerie As IList(Of Integer))

            Dim sql As String = ""

            sql = BuildSqlMastrini(daData, aData, codiceBpContoDa, codiceBpContoA, SoloPartiteAperte, businessPartners, listaIdSerie)

            Try
                ' Any failure, whether in the query or while copying values, is rethrown as
                ' LastSqlException carrying the SQL text that was sent.
                Dim rs As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql)
                Dim row As DsRptMastriniContabili.MastriniContabiliRow
                Dim val As Object
                ' Item resolves each column by the name or alias used in BuildSqlMastrini's
                ' SELECT, so renaming an alias there requires the same change here.
                With rs.Fields
                    While Not rs.EoF
                        row = dt.NewMastriniContabiliRow()

                        '"JDT1"."TransId"
                        With .Item("TransId")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetTransIdNull()
                            Else
                                row.TransId = val
                            End If
                        End With
                        '"JDT1"."Line_ID"
                        With .Item("Line_ID")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetLine_IDNull()
                            Else
                                row.Line_ID = val
                            End If
                        End With
                        '"JDT1"."Debit"
                        With .Item("Debit")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetDebitNull()
                            Else
                                row.Debit = val
                            End If
                        End With
                        '"JDT1"."Credit"
                        With .Item("Credit")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetCreditNull()
                            Else
                                row.Credit = val
                            End If
                        End With
                        '"JDT1"."DueDate"
                        With .Item("DueDate")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetDueDateNull()
                            Else
                                row.DueDate = val
                            End If
                        End With
                        '"JDT1"."ShortName"
                        With .Item("ShortName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetShortNameNull()
                            Else
                                row.ShortName = val
                            End If
                        End With
                        '"JDT1"."ContraAct"
                        With .Item("ContraAct")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetContraActNull()
                            Else
                                row.ContraAct = val
                            End If
                        End With
                        '"JDT1"."LineMemo"
                        With .Item("LineMemo")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetLineMemoNull()
                            Else
                                row.LineMemo = val
                            End If
                        End With
                        '"JDT1"."TransType"
                        With .Item("TransType")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetTransTypeNull()
                            Else
                                row.TransType = val
                            End If
                        End With
                        '"JDT1"."RefDate"
                        With .Item("RefDate")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetRefDateNull()
                            Else
                                row.RefDate = val
                            End If
                        End With
                        '"JDT1"."BaseRef"
                        With .Item("BaseRef")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetBaseRefNull()
                            Else
                                row.BaseRef = val
                            End If
                        End With
                        '"JDT1"."TaxDate"
                        With .Item("TaxDate")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetTaxDateNull()
                            Else
                                row.TaxDate = val
                            End If
                        End With
                        '"JDT1"."BalDueDeb"
                        With .Item("BalDueDeb")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetBalDueDebNull()
                            Else
                                row.BalDueDeb = val
                            End If
                        End With
                        '"OACT"."AcctName"
                        With .Item("OACT_AcctName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOACT_AcctNameNull()
                            Else
                                row.OACT_AcctName = val
                            End If
                        End With
                        '"OACT1"."AcctName"
                        With .Item("OACT1_AcctName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOACT1_AcctNameNull()
                            Else
                                row.OACT1_AcctName = val
                            End If
                        End With
                        '"OCRD"."CardName"
                        With .Item("OCRD_CardName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOCRD_CardNameNull()
                            Else
                                row.OCRD_CardName = val
                            End If
                        End With
                        '"OCRD1"."CardName"
                        With .Item("OCRD1_CardName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOCRD1_CardNameNull()
                            Else
                                row.OCRD1_CardName = val
                            End If
                        End With
                        '"NNM1"."SeriesName"
                        With .Item("SeriesName")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetSeriesNameNull()
                            Else
                                row.SeriesName = val
                            End If
                        End With
                        '"OITR"."ReconNum"
                        With .Item("OITR_ReconNum")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOITR_ReconNumNull()
                            Else
                                row.OITR_ReconNum = val
                            End If
                        End With
                        '"ITR1"."ReconNum"
                        With .Item("ITR1_ReconNum")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetITR1_ReconNumNull()
                            Else
                                row.ITR1_ReconNum = val
                            End If
                        End With

                        '"OITR"."ReconDate"
                        With .Item("ReconDate")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetReconDateNull()
                            Else
                                row.ReconDate = val
                            End If
                        End With
                        '"ITR1"."ReconSum"
                        With .Item("ReconSum")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetReconSumNull()
                            Else
                                row.ReconSum = val
                            End If
                        End With
                        '"ITR1"."IsCredit"
                        With .Item("IsCredit")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetIsCreditNull()
                            Else
                                row.IsCredit = val
                            End If
                        End With

                        '"JDT1"."BalDueCred"
                        With .Item("BalDueCred")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetBalDueCredNull()
                            Else
                                row.BalDueCred = val
                            End If
                        End With
                        '"JDT1"."CreatedBy"
                        With .Item("CreatedBy")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetCreatedByNull()
                            Else
                                row.CreatedBy = val
                            End If
                        End With
                        '"OITR"."Canceled"
                        With .Item("OITR_Canceled")
                            val = .Value
                            If (.IsNull = SAPbobsCOM.BoYesNoEnum.tYES) Then
                                row.SetOITR_CanceledNull()
                            Else
                                row.OITR_Canceled = val
                            End If
                        End With

                        ' The row is added before MoveNext, so dt.LongCount() already includes it
                        ' when the event fires. Example: after the third row of 50, the event
                        ' reports (3, 50).
                        dt.AddMastriniContabiliRow(row)
                        rs.MoveNext()
                        RaiseEvent RigaCaricata(dt.LongCount(), rs.RecordCount)
                    End While
                End With


                ' Releases the COM recordset once every row has been read.
                ComUtils.Release(rs)


            Catch ex As Exception
                Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
            End Try

        End Sub

        ''' <summary>
        ''' Values are embedded as SQL literals. Single quotes in the two codes are doubled, dates
        ''' pass through the ToSql extension, and series ids are integers. The result is ordered by
        ''' ShortName so each code's lines are grouped together.
        ''' </summary>
        Private Shared Function BuildSqlMastrini(daData As DateTime, aData As DateTime?, codiceBpContoDa As String, codiceBpContoA As String, SoloPartiteAperte As Boolean, businessPartners As Boolean, listaIdSerie As IList(Of Integer)) As String

            ' JDT1 is inner-joined to OJDT for the header's DocSeries, then left-joined to partner
            ' and account names twice: once on ContraAct and once on ShortName. It is also
            ' left-joined to the reconciliation rows and headers and to NNM1 for the series name.
            ' Missing matches leave those columns null rather than dropping the line.
            Dim result As String = "SELECT ""JDT1"".""TransId"", ""JDT1"".""Line_ID"", ""JDT1"".""Debit"", ""JDT1"".""Credit"", ""JDT1"".""DueDate"", ""JDT1"".""ShortName"", " & Environment.NewLine &
                "    ""JDT1"".""ContraAct"", ""JDT1"".""LineMemo"", ""JDT1"".""TransType"", ""JDT1"".""RefDate"", ""JDT1"".""BaseRef"", ""JDT1"".""TaxDate"",  " & Environment.NewLine &
                "    ""JDT1"".""BalDueDeb"", ""OACT"".""AcctName"" AS ""OACT_AcctName"", ""OCRD"".""CardName"" AS ""OCRD_CardName"", ""ocrd_1"".""CardName"" AS ""OCRD1_CardName"", ""oact_1"".""AcctName"" AS ""OACT1_AcctName"",  " & Environment.NewLine &
                "    ""NNM1"".""SeriesName"", ""OITR"".""ReconNum"" AS ""OITR_ReconNum"", ""OITR"".""ReconDate"", ""ITR1"".""ReconNum"" AS ""ITR1_ReconNum"", ""ITR1"".""ReconSum"",  " & Environment.NewLine &
                "    ""ITR1"".""IsCredit"", ""JDT1"".""BalDueCred"", ""JDT1"".""CreatedBy"", ""OITR"".""Canceled"" AS ""OITR_Canceled""  " & Environment.NewLine &
                "FROM (((((((""JDT1"" ""JDT1""  " & Environment.NewLine &
                "    INNER JOIN ""OJDT"" ""OJDT"" ON ""JDT1"".""TransId"" = ""OJDT"".""TransId"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""OCRD"" ""OCRD"" ON ""JDT1"".""ContraAct"" = ""OCRD"".""CardCode"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""OACT"" ""OACT"" ON ""JDT1"".""ContraAct"" = ""OACT"".""AcctCode"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""OCRD"" ""ocrd_1"" ON ""JDT1"".""ShortName"" = ""ocrd_1"".""CardCode"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""OACT"" ""oact_1"" ON ""JDT1"".""ShortName"" = ""oact_1"".""AcctCode"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""ITR1"" ""ITR1"" ON (((""JDT1"".""TransId"" = ""ITR1"".""TransId"") AND " & Environment.NewLine &
                "         (""JDT1"".""Line_ID"" = ""ITR1"".""TransRowId"")) AND (""JDT1"".""TransType"" = ""ITR1"".""SrcObjTyp"")) AND " & Environment.NewLine &
                "         (""JDT1"".""SourceID"" = ""ITR1"".""SrcObjAbs""))  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""OITR"" ""OITR"" ON ""ITR1"".""ReconNum"" = ""OITR"".""ReconNum"")  " & Environment.NewLine &
                "    LEFT OUTER JOIN ""NNM1"" ""NNM1"" ON ""OJDT"".""DocSeries"" = ""NNM1"".""Series""  " & Environment.NewLine &
                "WHERE ""JDT1"".""RefDate"" >= '" & daData.ToSql & "' " & Environment.NewLine &
                String.Format("      AND ""JDT1"".""ShortName"" BETWEEN '{0}' AND '{1}'", Replace(codiceBpContoDa, "'", "''"), Replace(codiceBpContoA, "'", "''")) & Environment.NewLine

            ' When aData is absent, the query has no upper date limit and includes every line from
            ' daData onward.
            If aData.HasValue Then
                result += String.Format(" AND ""JDT1"".""RefDate"" <= '{0}'", aData.Value.ToSql) & Environment.NewLine
            End If

            ' Keeps only lines whose remaining balance on the debit or the credit side is not
            ' zero, that is, lines not yet fully reconciled.
            If SoloPartiteAperte = True Then
                result += " AND (""JDT1"".""BalDueDeb"" <> 0 OR ""JDT1"".""BalDueCred"" <> 0)" & Environment.NewLine
            End If

            ' Chooses between business-partner lines and pure ledger-account lines through the
            ' Account/ShortName comparison built by BuildWhereBPoConti.
            result += " AND " & BuildWhereBPoConti("""JDT1""", businessPartners)

            ' BuildWhereSerie supplies its own leading " AND " or an empty string, so no separator
            ' is added here.
            result += BuildWhereSerie("OJDT", listaIdSerie)

            ' Only ShortName is ordered, so the order of lines within one code is whatever the
            ' database returns.
            result += Environment.NewLine & "ORDER BY ""JDT1"".""ShortName"""

            Return result

        End Function

        ''' <summary>
        ''' Sums Debit minus Credit per ShortName over lines dated before daData, limited to the
        ''' codes in elencoContiBp and filtered by the same partner/account and series rules. The
        ''' date upper bound, the code range and the open-items filter are not applied here.
        ''' Example: C001 with 100 debit and 30 credit before daData gives 70. A code with no
        ''' earlier lines produces no row.
        ''' </summary>
        Private Shared Sub FillDataTableSaldiIniziali(ByRef dt As DsRptMastriniContabili.SaldiInizialiDataTable, elencoContiBp As IEnumerable(Of String), daData As DateTime, businessPartners As Boolean, listaIdSerie As IList(Of Integer))

            Dim sql As String = ""

            ' The Join fills the quotes between the codes and the format string supplies the outer
            ' ones. Example: {"C1", "C2"} becomes IN ('C1', 'C2'). Any quote inside a code is
            ' doubled first.
            sql = String.Format("SELECT A.""ShortName"", SUM(A.""Debit"" - A.""Credit"") AS ""SaldoIniziale"" 
                    FROM ""JDT1"" A 
                    INNER JOIN ""OJDT"" B ON B.""TransId"" = A.""TransId""
                    WHERE A.""ShortName"" IN ('{0}') AND A.""RefDate"" < '{1}'
                    AND {2}
                    {3}
                    GROUP BY A.""ShortName""", String.Join("', '", elencoContiBp.Select(Function(c) Replace(c, "'", "''"))), daData.ToSql, BuildWhereBPoConti("A", businessPartners), BuildWhereSerie("B", listaIdSerie))

            Dim rs As SAPbobsCOM.Recordset = Nothing

            Try

                Dim row As DsRptMastriniContabili.SaldiInizialiRow

                With dt

                    ' Fired before ExecuteQuery so listeners can show that loading has started
                    ' while the grouped query runs.
                    RaiseEvent RigaSaldiInizialiCaricata(0, 0)

                    rs = B1Helper.ExecuteQuery(sql)

                    With rs.Fields

                        While Not rs.EoF
                            row = dt.NewSaldiInizialiRow()

                            ' Values are assigned without null checks. ShortName always matched
                            ' the IN list, so it is never null. SaldoIniziale is taken as the
                            ' database returns it.
                            row.ShortName = .Item("ShortName").Value
                            row.SaldoIniziale = .Item("SaldoIniziale").Value

                            dt.AddSaldiInizialiRow(row)
                            rs.MoveNext()

                            RaiseEvent RigaSaldiInizialiCaricata(dt.LongCount(), rs.RecordCount)
                        End While


                    End With

                End With

            Catch ex As Exception
                Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
            Finally
                ' Runs on both success and failure, so the recordset is released even when the
                ' query or the loop throws.
                ComUtils.Release(rs)
            End Try

        End Sub

        ''' <summary>
        ''' With businessPartners True, the condition is Account &lt;&gt; ShortName, which keeps
        ''' lines where ShortName holds a partner code different from the posting account. With
        ''' False, it is Account = ShortName, which keeps plain ledger-account lines. The alias is
        ''' inserted verbatim, so callers pass it already quoted when needed.
        ''' </summary>
        Private Shared Function BuildWhereBPoConti(jdt1Alias As String, businessPartners As Boolean) As String

            Dim uguale As String
            If businessPartners = True Then
                uguale = "<>"
            Else
                uguale = "="
            End If

            Return String.Format("{0}.""Account"" {1} {2}.""ShortName""", jdt1Alias, uguale, jdt1Alias)
        End Function

        ''' <summary>
        ''' Returns a clause that starts with " AND " so it can be appended directly after another
        ''' condition. Example: ids {3, 7} with alias B give " AND B."DocSeries" IN (3,7)". An empty
        ''' list returns an empty string, which means every series is included.
        ''' </summary>
        Private Shared Function BuildWhereSerie(ojdtAlias As String, listaIdSerie As IList(Of Integer)) As String

            Dim result As String
            If listaIdSerie.Any Then
                result = String.Format(" AND {0}.""DocSeries"" IN ({1})", ojdtAlias, String.Join(",", listaIdSerie))
            Else
                result = ""
            End If

            Return result

        End Function

    End Class


End Class
