' Keeps the list of user codes in "@BRABENEX_RINGLICUTE". GetAll returns every row sorted by
' U_CodUte, each mapped to a LicenzaUtente through DataReaderToClass. Salva replaces the whole
' table in one transaction: EliminaLicenze deletes every row, then InserisciLicenze writes the
' given list. On failure the transaction is rolled back and the original exception is rethrown.
Imports System.Reflection
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class LicenzaUtenteDM

#Region " Read "

    Public Shared Function GetAll() As IList(Of LicenzaUtente)
        Dim SQL As String = ""
        Dim out As New List(Of LicenzaUtente)()
        Dim RecSet As SAPbobsCOM.Recordset
        Dim item As New LicenzaUtente()

        Try
            SQL = "SELECT A.* " +
                  "FROM ""@BRABENEX_RINGLICUTE"" A " +
                  "ORDER BY ""U_CodUte"""

            RecSet = B1Helper.ExecuteQuery(SQL)

            While RecSet.EoF = False
                item = DataReaderToClass(RecSet)

                out.Add(item)

                RecSet.MoveNext()
            End While
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try

        Return out
    End Function

    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As LicenzaUtente
        Return New LicenzaUtente With {
        .CodiceUtente = CStr(rec.Fields.Item("U_CodUte").Value)}
    End Function

#End Region

#Region " Save "

    ''' <summary>
    ''' Passing an empty list commits an empty table.
    ''' </summary>
    Public Shared Sub Salva(licenze As IList(Of LicenzaUtente))
        Try
            DataContextBase.Company.StartTransaction()
            EliminaLicenze()
            InserisciLicenze(licenze)
            DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch e As Exception
            If DataContextBase.Company.InTransaction Then
                DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' There is no WHERE clause, so every row is removed.
    ''' </summary>
    Private Shared Sub EliminaLicenze()
        Dim SQL As String = ""

        Try
            SQL = "DELETE FROM ""@BRABENEX_RINGLICUTE"""

            B1Helper.ExecuteQuery(SQL)
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub

    Private Shared Sub InserisciLicenze(licenze As IList(Of LicenzaUtente))
        Dim SQL As String = ""
        Dim ID As String

        Try
            Using iterator = licenze.GetEnumerator
                While iterator.MoveNext()
                    Dim item = iterator.Current

                    ' Each Code is the current table maximum plus one, padded to 8 digits, and is
                    ' read after the previous insert. With a maximum of 7, two items get
                    ' "00000008" and "00000009".
                    ID = (UserTableDM.GetMaxCodiceUT("@BRABENEX_RINGLICUTE") + 1).ToString("00000000")

                    SQL = "INSERT INTO ""@BRABENEX_RINGLICUTE"" " +
                          "(""Code"", ""Name"", ""U_CodUte"") " +
                          $"VALUES ('{ID}', '{ID}', '{Replace(item.CodiceUtente, "'", "''")}')"

                    B1Helper.ExecuteQuery(SQL)
                End While
            End Using
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub

#End Region

End Class
