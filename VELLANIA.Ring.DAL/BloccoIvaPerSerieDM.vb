' Reads and replaces the rows of the user table "@BRABENEX_BLOCIVASER" that link a series number
' to VAT codes. GetBySerie lists a series' rows, keeping only those whose VAT code has a matching
' Code in OVTG. Salva replaces a series' rows inside one company transaction: CancellaBlocchiIva
' deletes them, then SalvaBlocchiIva inserts the new list. Any failure rolls the transaction back
' and is rethrown wrapped in an ApplicationException.
Imports System.Reflection
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class BloccoIvaPerSerieDM

#Region " Read "

    ''' <summary>
    ''' There is no ORDER BY, so row order is whatever the database returns. A series with no rows
    ''' gives an empty list.
    ''' </summary>
    Public Shared Function GetBySerie(idSerie As Integer) As IList(Of BloccoIvaPerSerie)
        Dim SQL As String = ""
        Dim out As New List(Of BloccoIvaPerSerie)()

        Try
            SQL = $"SELECT A.* "
            SQL += $"FROM ""@BRABENEX_BLOCIVASER"" A "
            ' The inner join drops any row whose U_CodiceIva has no matching Code in OVTG.
            SQL += $"INNER JOIN OVTG B ON A.""U_CodiceIva"" = B.""Code"" "
            SQL += $"WHERE ""U_Series"" = {idSerie}"

            Dim recSet = B1Helper.ExecuteQuery(SQL)

            While recSet.EoF = False

                Dim item = New BloccoIvaPerSerie With {
                        .IdSerie = CInt(recSet.Fields.Item("U_Series").Value),
                        .CodiceIva = recSet.Fields.Item("U_CodiceIva").Value.ToString
                    }
                out.Add(item)

                recSet.MoveNext()
            End While
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try

        Return out
    End Function

#End Region

    Public Shared Sub Salva(idSerie As Integer, blocchiIva As IList(Of BloccoIvaPerSerie))
        Try
            ' The delete and the inserts share one transaction, so a failing insert also undoes
            ' the delete and the series keeps its earlier rows.
            DataContextBase.Company.StartTransaction()
            CancellaBlocchiIva(idSerie)
            ' Each row is written with the item's own IdSerie, not the idSerie parameter used by
            ' the delete.
            SalvaBlocchiIva(blocchiIva)
            DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            ' If StartTransaction itself failed, no transaction is open and no rollback is
            ' attempted.
            If DataContextBase.Company.InTransaction Then
                DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            End If
            Throw New ApplicationException("Errore in salvataggio parametri.", ex)
        End Try
    End Sub

    Private Shared Sub CancellaBlocchiIva(idSerie As Integer)
        Dim SQL As String = ""

        Try
            SQL = $"DELETE FROM ""@BRABENEX_BLOCIVASER"" WHERE ""U_Series"" = {idSerie}"
            B1Helper.ExecuteQuery(SQL)
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub

    Private Shared Sub SalvaBlocchiIva(blocchiIva As IList(Of BloccoIvaPerSerie))
        Dim SQL As String = ""
        Dim ID As String

        Try
            Using iterator = blocchiIva.GetEnumerator
                While iterator.MoveNext()
                    Dim item = iterator.Current

                    ' Code is the table's current maximum plus one, padded to 8 digits. Each
                    ' insert runs before the next maximum is read, so with a maximum of 41 the
                    ' items get "00000042", "00000043" and so on.
                    ID = (UserTableDM.GetMaxCodiceUT("@BRABENEX_BLOCIVASER") + 1).ToString("00000000")

                    SQL = "INSERT INTO ""@BRABENEX_BLOCIVASER"" " +
                          "(""Code"", ""Name"", ""U_Series"", ""U_CodiceIva"") " +
                          $"VALUES ('{ID}', '{ID}', {item.IdSerie}, '{Replace(item.CodiceIva, "'", "''")}')"

                    B1Helper.ExecuteQuery(SQL)
                End While
            End Using
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub


End Class
