' Provides VAT plafond data for the VAT settlement. GetSqlString builds the shared FROM/WHERE text
' over B1_VatView joined to the VAT group table OVTG, limited to groups flagged as plafond.
' Callers append their own grouping or extra condition. GetImponibilePerGruppo adds up the signed
' taxable base per plafond group, and EsistonoDocumentiConDataPrecedente checks for documents
' dated before the period. The nested StampaRiepilogoPlafond class reads the settlement table for
' one year into a typed dataset. Query failures are rethrown as LastSqlException carrying the SQL
' text.
Imports SAPbobsCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports System.Reflection

#Region "plafond"
Public Class PlafondDM

    Public Shared Function GetImponibilePerGruppo(ByVal datainizio As Date, ByVal datafine As Date, ByVal codiciGruppoPlafond() As BO.PlafondGruppoIva,
                                                  dataCalcoloPlafond As BO.LiquidazioneIVA.EnumDataCalcoloPlafond) As List(Of BO.DtoPlafond)
        Dim list As New List(Of BO.DtoPlafond)

        Dim sql As String
        Dim r As Recordset
        Dim item As BO.DtoPlafond

        Dim campoData As String

        ' Only the two enum values map to a date column; any other value stops the method with an
        ' ArgumentException.
        Select Case dataCalcoloPlafond
            Case BO.LiquidazioneIVA.EnumDataCalcoloPlafond.DataRegistrazione
                campoData = "DocDate"
            Case BO.LiquidazioneIVA.EnumDataCalcoloPlafond.DataDocumento
                campoData = "TaxDate"
            Case Else
                Throw New ArgumentException("Parametro data calcolo plafond non impostato correttamente.")
        End Select

        ' Each base amount is multiplied by two signs, one for a cancelled document and one for a
        ' credit line. For example, BaseSum 100 on a credit line of a non-cancelled document adds
        ' -100, and on a cancelled one adds +100.
        sql = GetSqlString("SELECT T1.""U_BRABENEX_GrpPlafond"" AS ""Gruppo"", SUM((CASE T0.""CANCELED"" WHEN 'C' THEN -1 ELSE 1 END * CASE T0.""CrditDebit"" WHEN 'C' THEN -1 ELSE 1 END) * T0.""BaseSum"") AS Imponibile ",
                                                         datainizio, datafine, campoData, codiciGruppoPlafond)
        ' The text from GetSqlString always ends in a space, so GROUP BY can be appended directly.
        sql &= "GROUP BY T1.""U_BRABENEX_GrpPlafond"""
        Try
            r = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        While r.EoF = False

            item = New BO.DtoPlafond
            item.CodiceGruppoIva = r.Fields.Item("Gruppo").Value
            item.Imponibile = r.Fields.Item("Imponibile").Value

            list.Add(item)

            r.MoveNext()
        End While
        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(r)

        Return list

    End Function

    ''' <summary>
    ''' The period is always filtered by DocDate, not by the setting used for the totals. The method
    ''' returns True if at least one document in that period has a TaxDate before datainizio.
    ''' </summary>
    Public Shared Function EsistonoDocumentiConDataPrecedente(ByVal datainizio As Date, ByVal datafine As Date, ByVal codiciGruppoPlafond() As BO.PlafondGruppoIva) As Boolean
        Dim list As New List(Of BO.DtoPlafond)

        Dim sql As String
        Dim r As Recordset

        sql = GetSqlString("SELECT TOP 1 T0.""TaxDate""", datainizio, datafine, "DocDate", codiciGruppoPlafond)
        sql &= " AND T0.""TaxDate"" < '" & datainizio.ToSql & "'"
        Try
            r = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Dim esistono As Boolean = r.EoF = False
        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(r)
        Return esistono

    End Function

    ''' <summary>
    ''' Returns a SELECT without GROUP BY or ORDER BY, so callers can append further conditions or
    ''' grouping.
    ''' </summary>
    Private Shared Function GetSqlString(ByVal SelectList As String, ByVal datainizio As Date, ByVal datafine As Date, ByVal campoData As String, ByVal codiciGruppoPlafond() As BO.PlafondGruppoIva) As String

        Dim tmp As String
        Dim filtroPlafond As String = ""

        ' An empty array adds no group filter, so all plafond groups are included.
        If codiciGruppoPlafond.Length > 0 Then
            'filtro per gruppo iva plafond passato
            For Each gruppoIva As BO.PlafondGruppoIva In codiciGruppoPlafond
                filtroPlafond &= ", '" & Replace(gruppoIva.Codice, "'", "''") & "'"
            Next
            ' The loop builds ", 'A', 'B'", and Substring(2) drops the first comma and space to
            ' give "'A', 'B'". Single quotes in codes are doubled.
            filtroPlafond = " AND T1.""U_BRABENEX_GrpPlafond"" IN (" & filtroPlafond.Substring(2) & ") "
        End If

        ' campoData is inserted as a column name. BETWEEN includes both datainizio and datafine.
        tmp = SelectList & " FROM ""B1_VatView"" T0 " &
               "INNER JOIN ""OVTG"" T1 ON T0.""Code"" = T1.""Code"" " &
               "WHERE T1.""U_BRABENEX_Plafond"" = 'Y' AND (T0.""Isdeferred"" = 'N' OR (T0.""Isdeferred"" = 'Y'  AND  T0.""SrcObjType"" IN ('13', '18', '203', '204', '14', '19'))) " &
               "AND T0.""" & campoData & """ BETWEEN '" & datainizio.ToSql & "' AND '" & datafine.ToSql & "' " &
               filtroPlafond

        Return tmp

    End Function

    Public Class StampaRiepilogoPlafond
        ''' <summary>
        ''' The whole read loop is inside the Try, so errors while mapping a row are also wrapped
        ''' together with the SQL text.
        ''' </summary>
        Public Shared Function GetDataSetRiepilogoPlafond(ByVal anno As Integer) As BO.DsRptRiepilogoPlafond
            Dim sql As String = ""
            Dim r As Recordset
            Dim ds As New BO.DsRptRiepilogoPlafond
            Dim t As BO.DsRptRiepilogoPlafond.LiquidazioneIvaDataTable = ds.LiquidazioneIva
            Dim row As BO.DsRptRiepilogoPlafond.LiquidazioneIvaRow

            sql = BuildSql(anno)
            Try
                r = B1Helper.ExecuteQuery(sql)
                While r.EoF = False

                    row = t.NewLiquidazioneIvaRow
                    row.U_Periodo = r.Fields.Item("U_Periodo").Value
                    row.U_Anno = r.Fields.Item("U_Anno").Value
                    row.U_PlafondIniziale = r.Fields.Item("U_PlafondIniziale").Value
                    row.U_PlafondValAcq = r.Fields.Item("U_PlafondValAcq").Value
                    row.U_PlafondValGrp1 = r.Fields.Item("U_PlafondValGrp1").Value
                    row.U_PlafondValGrp2 = r.Fields.Item("U_PlafondValGrp2").Value
                    t.AddLiquidazioneIvaRow(row)

                    r.MoveNext()
                End While
            Catch ex As Exception
                Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
            End Try
            Return ds
        End Function

        Private Shared Function BuildSql(ByVal anno As Integer) As String
            Dim sql As String

            sql = "SELECT ""U_Periodo"", ""U_Anno"", ""U_PlafondIniziale"", ""U_PlafondValAcq"", ""U_PlafondValGrp1"", ""U_PlafondValGrp2""  " & vbCrLf &
                  "FROM ""@BRABENEX_LIQIVA""" & vbCrLf &
                  "WHERE ""U_Periodo"" <> 'AAA' AND ""U_Anno"" = " & anno

            Return sql
        End Function

    End Class

End Class
#End Region
