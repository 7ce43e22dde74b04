' Maintains per-user unlock rows in the user table @BRABENEX_SBLOCUTENTE, each tying a user to an
' optional journal series and a business partner code. The methods delete all rows of a user,
' insert one row, or test whether an identical row exists. Database errors become a
' LastSqlException carrying the SQL text.
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports System.Reflection

Public Class SblocchiPerUtenteDM

    Public Shared Sub EliminaPerUtente(idUtente As Integer)

        Dim sql As String = ""

        Try
            ' Removes every row of the user in one statement, and finding no rows is not an error.
            sql = "DELETE FROM ""@BRABENEX_SBLOCUTENTE"" WHERE ""U_IdUtente"" = " & idUtente.ToString
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
    End Sub

    Public Shared Sub Crea(o As SblocchiPerUtente)

        Dim sql As String = ""
        ' The next code is fetched before the insert and used as both Code and Name.
        Dim code As String = UserTableDM.GetNextCodice("@BRABENEX_SBLOCUTENTE")

        Try
            sql = "INSERT INTO ""@BRABENEX_SBLOCUTENTE"" (""Code"", ""Name"", ""U_IdUtente"", ""U_IdSerie"", ""U_CodiceBpDi"") " &
                  String.Format("VALUES ('{0}', '{1}', {2}, {3}, '{4}')",
                                code,
                                code,
                                o.IdUtente.ToString,
                                o.IdSerieSbloccoPrimaNota.ToSql,
                                o.CodiceBpDichiarazioneIntento.ToSql)
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.Message, ex, sql)
        End Try
    End Sub

    Public Shared Function SbloccoGiaPresente(o As SblocchiPerUtente) As Boolean

        Dim sql As String = ""
        Dim rs As SAPbobsCOM.Recordset

        Try

            ' A missing series is compared with IS, because in SQL a comparison with = against
            ' NULL never matches.
            Dim op As String = "IS"
            If o.IdSerieSbloccoPrimaNota.HasValue Then
                op = "="
            End If

            ' TOP 1 1 reads at most one row, so the answer rests only on whether any row was
            ' returned.
            sql = String.Format("SELECT TOP 1 1 FROM ""@BRABENEX_SBLOCUTENTE"" WHERE ""U_IdUtente"" = {0} ", o.IdUtente.ToString) &
                  String.Format("AND ""U_IdSerie"" {0} {1} ", op, o.IdSerieSbloccoPrimaNota.ToSql) &
                  String.Format("AND ""U_CodiceBpDi"" = '{0}'", o.CodiceBpDichiarazioneIntento.ToSql)

            rs = B1Helper.ExecuteQuery(sql)

            Return Not rs.EoF

        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
    End Function


End Class
