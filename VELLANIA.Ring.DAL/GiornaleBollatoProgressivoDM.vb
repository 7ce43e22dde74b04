' Persists progress records in the user table @BRABENEX_GIOBOLPROGR, each holding a year, a
' period, start and end page and row, and debit and credit balances. Every read runs a query and
' maps each row through DataReaderToClass. Writes insert a record under the next free code, update
' only its end page and end row, or delete it by Code. GetLast returns the record whose Code sorts
' highest, or a GiornaleBollatoProgressivoSconosciuto instance when the table is empty, so callers
' receive an object in both cases.
Imports System.Reflection
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Utils

Public Class GiornaleBollatoProgressivoDM

    ''' <summary>
    ''' The trailing space lets WHERE or ORDER BY be appended directly.
    ''' </summary>
    Private Const SELECT_STRING As String = "SELECT A.* FROM ""@BRABENEX_GIOBOLPROGR"" A "

#Region "public"

    Public Shared Function GetAll() As IList(Of GiornaleBollatoProgressivo)

        Dim result As New List(Of GiornaleBollatoProgressivo)
        Dim rec As Recordset

        ' Sorting by year and then period gives rows in chronological order, provided the period
        ' strings sort in that order.
        Dim sql As String = SELECT_STRING &
            " ORDER BY A.""U_Anno"", A.""U_Periodo"""

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        While rec.EoF = False
            Dim tmp As GiornaleBollatoProgressivo = DataReaderToClass(rec)
            result.Add(tmp)
            rec.MoveNext()
        End While

        Return result

    End Function

    Public Shared Function GetByPeriodo(anno As Integer, periodo As String) As IList(Of GiornaleBollatoProgressivo)

        Dim result As New List(Of GiornaleBollatoProgressivo)
        Dim rec As Recordset

        ' The year is a number and goes in bare, while the period is a string, so it is quoted
        ' with its apostrophes doubled.
        Dim sql As String = SELECT_STRING &
            " WHERE A.""U_Anno"" = " & anno.ToString &
            " AND A.""U_Periodo"" = '" & Replace(periodo, "'", "''") & "' " &
            " ORDER BY A.""U_Anno"", A.""U_Periodo"""

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        While rec.EoF = False
            Dim tmp As GiornaleBollatoProgressivo = DataReaderToClass(rec)
            result.Add(tmp)
            rec.MoveNext()
        End While

        Return result

    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Field values are assigned through late-bound conversion, so a column whose type does not fit
    ''' its property fails at this point.
    ''' </summary>
    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As GiornaleBollatoProgressivo
        Dim result As GiornaleBollatoProgressivo = New GiornaleBollatoProgressivo
        With rec.Fields
            result.Id = .Item("Code").Value.ToString()
            result.Periodo = .Item("U_Periodo").Value.ToString()
            result.Anno = .Item("U_Anno").Value
            result.PaginaIniziale = .Item("U_PaginaInizio").Value
            result.PaginaFinale = .Item("U_PaginaFine").Value
            result.RigaIniziale = .Item("U_RigaInizio").Value
            result.RigaFinale = .Item("U_RigaFine").Value

            result.SaldoDare = .Item("U_SaldoDare").Value
            result.SaldoAvere = .Item("U_SaldoAvere").Value
        End With
        Return result
    End Function

    ''' <summary>
    ''' The two balances are formatted with ToSql rather than ToString before being put into the
    ''' INSERT text.
    ''' </summary>
    Public Shared Sub Crea(e As GiornaleBollatoProgressivo)
        Dim cmd As String = ""
        Dim id As String = UserTableDM.GetNextCodice("@BRABENEX_GIOBOLPROGR")

        Try
            ' The generated id fills both Code and Name, as in the other user-table inserts.
            cmd = "INSERT INTO ""@BRABENEX_GIOBOLPROGR"" (""Code"", ""Name"", ""U_Periodo"", ""U_Anno"", ""U_PaginaInizio"", ""U_PaginaFine"", ""U_RigaInizio"", ""U_RigaFine"", ""U_SaldoDare"", ""U_SaldoAvere"") VALUES ('" & id & "', '" & id & "', '" & Replace(e.Periodo, "'", "''") & "', " & e.Anno.ToString & ", " & e.PaginaIniziale.ToString & ", " & e.PaginaFinale.ToString & ", " & e.RigaIniziale.ToString & ", " & e.RigaFinale.ToString & ", " & e.SaldoDare.ToSql & ", " & e.SaldoAvere.ToSql & ")"
            B1Helper.ExecuteQuery(cmd)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString(), ex, cmd)
        End Try
    End Sub

    ''' <summary>
    ''' Only the end page and the end row change, and the record is matched on its Code; the start
    ''' values and balances keep what they were.
    ''' </summary>
    Public Shared Sub AggiornaPaginaRigaFinale(id As String, paginaFinale As Integer, rigaFinale As Integer)
        Dim cmd As String = ""
        Try
            cmd = "UPDATE ""@BRABENEX_GIOBOLPROGR"" " &
                "SET ""U_PaginaFine"" = " & paginaFinale & ", " &
                """U_RigaFine"" = " & rigaFinale & " " &
                "WHERE ""Code"" = '" & Replace(id, "'", "''") & "'"
            B1Helper.ExecuteQuery(cmd)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, cmd)
        End Try
    End Sub

    Public Shared Sub Elimina(id As String)
        Dim cmd As String = ""
        Try
            cmd = "DELETE FROM ""@BRABENEX_GIOBOLPROGR"" WHERE ""Code"" = '" & Replace(id, "'", "''") & "'"
            B1Helper.ExecuteQuery(cmd)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, cmd)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result yields the sentinel subclass instead of Nothing, so callers need no null
    ''' check.
    ''' </summary>
    Public Shared Function GetLast() As GiornaleBollatoProgressivo
        Dim r As SAPbobsCOM.Recordset = _GetLast
        If r.EoF Then
            Return New GiornaleBollatoProgressivoSconosciuto
        End If
        Return DataReaderToClass(r)
    End Function

    ''' <summary>
    ''' With a year given, the search is limited to that year. GetLast never passes one, so it
    ''' orders every row in the table.
    ''' </summary>
    Private Shared Function _GetLast(Optional anno As Integer? = Nothing) As SAPbobsCOM.Recordset
        Dim sql As String = SELECT_STRING
        If anno.HasValue Then
            ' The trailing space keeps the following ORDER BY separate from the year value.
            sql &= "WHERE A.""U_Anno"" = " & anno.Value & " "
        End If
        ' Descending order puts the highest Code first. Code is compared as stored, so "last"
        ' means the highest Code in the column's sort order.
        sql &= "ORDER BY A.""Code"" DESC"
        Try
            Return B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try
    End Function

#End Region

End Class
