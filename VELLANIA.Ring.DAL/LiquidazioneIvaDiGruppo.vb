' Reads group VAT settlement records from the @BRABENEX_LIQIVAGRP user table and maps each row
' into a proxy object that fetches its company list from @BRABENEX_LIQIVAGRPS only when that list
' is first read. The single-record lookups (by year and period, by code, or the latest one) return
' a shared unknown instance when no row matches. Every query failure is rethrown as
' LastSqlException carrying the SQL text that was run. AssegnaId only stamps a new code from the
' table's counter on an object.
Imports VELLANIA.Common.XmlStructure.B1RecordsetStructure
Imports VELLANIA.Common.DAL
Imports System.Reflection

''' <summary>
''' Created only by DataReaderToClass, so every settlement returned by the lookups loads its company
''' list lazily, keyed by its Id.
''' </summary>
Friend Class LiquidazioneIvaDiGruppoProxy
    Inherits BO.LiquidazioneIvaDiGruppo

    Private ElencoSocietaLoaded As Boolean

    Public Sub New()
        ' The base constructor sets the empty default list through the setter: that is not loaded.
        ElencoSocietaLoaded = False
    End Sub

    Public Overrides Property ElencoSocieta As IList(Of BO.LiquidazioneIvaDiGruppo.Societa)
        Get
            ' The flag is set only after the query returns, so a failed load is retried on the
            ' next read. Setting the list also sets the flag, so a later read returns the
            ' assigned list.
            If Not ElencoSocietaLoaded Then
                MyBase.ElencoSocieta = LiquidazioneIvaDiGruppoDM.GetElencoSocieta(MyBase.Id)
                ElencoSocietaLoaded = True
            End If
            Return MyBase.ElencoSocieta
        End Get
        Set(value As IList(Of BO.LiquidazioneIvaDiGruppo.Societa))
            MyBase.ElencoSocieta = value
            ElencoSocietaLoaded = True
        End Set
    End Property

End Class

Public Class LiquidazioneIvaDiGruppoDM

    ''' <summary>
    ''' The year goes into the SQL as a plain integer. The period is treated as empty when it is
    ''' Nothing and has its single quotes doubled, so a period O'1 is sent as 'O''1'. Only the first
    ''' matching row is mapped.
    ''' </summary>
    Public Shared Function GetByKey(ByVal anno As Integer, ByVal periodo As String) As BO.LiquidazioneIvaDiGruppo
        Dim sqlStatement As String = ""
        Try
            sqlStatement = "SELECT * FROM ""@BRABENEX_LIQIVAGRP"" " _
                & String.Format("WHERE ""U_Anno"" = {0} AND ""U_Periodo"" = '{1}'", anno, If(periodo, "").Replace("'", "''"))
            Dim rs = B1Helper.ExecuteQueryAsNetRecordset(sqlStatement)
            ' When there is no match, the shared unknown instance is returned instead of Nothing.
            If rs.Rows.Any Then
                Return DataReaderToClass(rs.Rows(0))
            Else
                Return BO.LiquidazioneIvaDiGruppoSconosciuta.GetInstance
            End If
        Catch ex As Exception
            ' sqlStatement starts empty, so the exception still carries a string if the failure
            ' happens before the statement is built.
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup on the primary Code column, with the same quote escaping and the same
    ''' unknown-instance fallback.
    ''' </summary>
    Public Shared Function GetByKey(ByVal code As String) As BO.LiquidazioneIvaDiGruppo
        Dim sqlStatement As String = ""
        Try
            sqlStatement = "SELECT * FROM ""@BRABENEX_LIQIVAGRP"" " _
                & String.Format("WHERE ""Code"" = '{0}'", If(code, "").Replace("'", "''"))
            Dim rs = B1Helper.ExecuteQueryAsNetRecordset(sqlStatement)
            If rs.Rows.Any Then
                Return DataReaderToClass(rs.Rows(0))
            Else
                Return BO.LiquidazioneIvaDiGruppoSconosciuta.GetInstance
            End If
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    Public Shared Function GetLast() As BO.LiquidazioneIvaDiGruppo
        ' Nothing becomes an Integer? without a value, so no year filter is applied and the latest
        ' record across all years is chosen.
        Return _GetLast(Nothing)
    End Function

    Public Shared Function GetLast(ByVal anno As Integer) As BO.LiquidazioneIvaDiGruppo
        Return _GetLast(anno)
    End Function

    Private Shared Function _GetLast(ByVal anno As Integer?) As BO.LiquidazioneIvaDiGruppo
        Dim sqlStatement As String = ""
        Try
            ' Rows sort by year descending, then by period descending with 'AAA' mapped to 'ZZZ'.
            ' This puts the AAA period ahead of periods that sort below 'ZZZ': within one year
            ' holding '12' and 'AAA', TOP 1 returns 'AAA'.
            sqlStatement = "SELECT TOP 1 * FROM ""@BRABENEX_LIQIVAGRP"" " _
                & If(anno.HasValue, String.Format("WHERE ""U_Anno"" = {0} ", anno.Value), "") _
                & "ORDER BY ""U_Anno"" DESC, CASE ""U_Periodo"" WHEN 'AAA' THEN 'ZZZ' ELSE ""U_Periodo"" END DESC"
            Dim rs = B1Helper.ExecuteQueryAsNetRecordset(sqlStatement)
            If rs.Rows.Any Then
                Return DataReaderToClass(rs.Rows(0))
            Else
                Return BO.LiquidazioneIvaDiGruppoSconosciuta.GetInstance
            End If
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the single-record lookups, a year with no rows gives an empty list, not the unknown
    ''' instance. There is no ORDER BY, so the list keeps the order the database returns.
    ''' </summary>
    Public Shared Function GetByAnno(ByVal anno As Integer) As IList(Of BO.LiquidazioneIvaDiGruppo)
        Dim res As New List(Of BO.LiquidazioneIvaDiGruppo)
        Dim sqlStatement As String = "SELECT * FROM ""@BRABENEX_LIQIVAGRP"" " _
            & String.Format("WHERE ""U_Anno"" = {0}", anno)
        Try
            For Each row In B1Helper.ExecuteQueryAsNetRecordset(sqlStatement).Rows
                res.Add(DataReaderToClass(row))
            Next
            Return res
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function


    ''' <summary>
    ''' Id is taken from Code, and the proxy later uses it to load its company list. ElencoSocieta
    ''' is left unset here, so the first read runs that query. Amounts go through GetDecimalValue
    ''' and the payment date through GetDateValue; the other fields receive the raw field Value.
    ''' </summary>
    Private Shared Function DataReaderToClass(ByVal row As RecordsetRow) As BO.LiquidazioneIvaDiGruppo
        Return New LiquidazioneIvaDiGruppoProxy With {
            .Id = row.GetField("Code").Value,
            .Periodo = row.GetField("U_Periodo").Value,
            .Anno = row.GetField("U_Anno").Value,
            .PaginaIniziale = row.GetField("U_PaginaInizio").Value,
            .PaginaFinale = row.GetField("U_PaginaFine").Value,
            .PeriodoPrecedenteCredito = row.GetField("U_PeriodoPrecC").GetDecimalValue,
            .AnnoPrecedenteCredito = row.GetField("U_AnnoPrecC").GetDecimalValue,
            .ImportoPagato = row.GetField("U_ImportoPagato").GetDecimalValue,
            .DataPagamento = row.GetField("U_DataPagamento").GetDateValue,
            .MotivoPagamento = row.GetField("U_MotivoPagamento").Value,
            .UfficioImposte = row.GetField("U_UfficioImposte").Value,
            .ModalitaPagamento = row.GetField("U_ModalitaPagamento").Value
        }
    End Function

    ''' <summary>
    ''' Overwrites any existing Id with the next code that UserTableDM gives for the header table.
    ''' Nothing is written to the database here.
    ''' </summary>
    Public Shared Sub AssegnaId(ByVal liqIvaGrp As BO.LiquidazioneIvaDiGruppo)
        Dim id As String = UserTableDM.GetNextCodice("@BRABENEX_LIQIVAGRP")
        liqIvaGrp.Id = id
    End Sub

    ''' <summary>
    ''' Returns one entry per child row whose Code equals the settlement's Id, or an empty list when
    ''' there are none. Called by the proxy getter with MyBase.Id.
    ''' </summary>
    Friend Shared Function GetElencoSocieta(ByVal code As String) As IList(Of BO.LiquidazioneIvaDiGruppo.Societa)
        Dim sqlStatement As String = ""
        Dim res As New List(Of BO.LiquidazioneIvaDiGruppo.Societa)

        Try
            sqlStatement = "SELECT A.* FROM ""@BRABENEX_LIQIVAGRPS"" A " _
                & $"WHERE ""Code"" = '{If(code, "").Replace("'", "''")}'"

            For Each row In B1Helper.ExecuteQueryAsNetRecordset(sqlStatement).Rows
                Dim liqCreditoAltrePosizioni As BO.LiquidazioneIvaDiGruppo.Societa = DataReaderToClassSocieta(row)
                res.Add(liqCreditoAltrePosizioni)
            Next

            Return res
        Catch ex As Exception
            Throw New LastSqlException($"Errore In {MethodBase.GetCurrentMethod().Name}.", ex, sqlStatement)
        End Try
    End Function

    ''' <summary>
    ''' Every mapped row is marked LiquidazioneIvaPresente = True.
    ''' </summary>
    Private Shared Function DataReaderToClassSocieta(ByVal row As RecordsetRow) As BO.LiquidazioneIvaDiGruppo.Societa
        Dim val = New BO.LiquidazioneIvaDiGruppo.Societa With {
            .NomeDatabase = row.GetField("U_NomeDB").Value,
            .RagioneSociale = row.GetField("U_RagioneSociale").Value,
            .ImportoIvaDebito = row.GetField("U_IvaDebito").GetDecimalValue,
            .ImportoIvaCredito = row.GetField("U_IvaCredito").GetDecimalValue,
            .LiquidazioneIvaPresente = True
        }
        Return val
    End Function

End Class
