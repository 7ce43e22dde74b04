' Reads and writes page-number progress records for VAT registers in the @BRABENEX_REGIVAPROGR
' user table. Each record ties a register code, year and period to a first and last page. Reads
' share one SELECT built by GetSqlSelectString, which joins the register definition to add its
' name as DesRegIva. They run through B1Helper.ExecuteQueryAsNetRecordset, and DataReaderToClass
' maps the returned rows. Writes are INSERT, UPDATE and DELETE statements run with
' B1Helper.ExecuteQuery, with new keys from UserTableDM.GetNextCodice and text values escaped by
' SqlText.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Ring.BO

Public Class RegistroIvaProgressivoDM

    Private Shared Function SqlText(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' A value for take adds a TOP clause and Nothing returns all rows. GetLast passes 1 so only
    ''' the newest row comes back.
    ''' </summary>
    Private Shared Function GetSqlSelectString(take As Integer?) As String
        Dim [sTop] = ""
        If take.HasValue Then
            [sTop] = " TOP " & take.Value
        End If
        Return String.Format("SELECT {0} A.*, B.""Name"" AS ""DesRegIva""", [sTop]) &
            "FROM ""@BRABENEX_REGIVAPROGR"" A LEFT OUTER JOIN ""@BRABENEX_REGIVADEF"" B ON A.""U_CodRegIva"" = B.""Code"" "
    End Function

    Public Shared Function GetAll() As IList(Of RegistroIvaProgressivo)
        Dim sql As String
        Dim resultList As IList(Of RegistroIvaProgressivo) = New List(Of RegistroIvaProgressivo)

        ' Sorts by year, then by period; U_Periodo is a text column, so periods within a year sort
        ' as strings.
        sql = GetSqlSelectString(Nothing) & " ORDER BY A.""U_Anno"", A.""U_Periodo"""
        Try
            Dim data = B1Helper.ExecuteQueryAsNetRecordset(sql)
            For Each row In data.Rows
                Dim temp As RegistroIvaProgressivo = DataReaderToClass(row)
                resultList.Add(temp)
            Next
            Return resultList
        Catch ex As LastSqlException
            ' Only LastSqlException is caught; it is rethrown with this method's name and the SQL
            ' while keeping the original inner exception. Other exception types pass through
            ' unchanged.
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex.InnerException, sql)
        End Try
    End Function

    ''' <summary>
    ''' Returns the records of one year and period across all registers; the period is compared as
    ''' quoted text.
    ''' </summary>
    Public Shared Function GetByPeriodo(anno As Integer, periodo As String) As IList(Of RegistroIvaProgressivo)
        Dim sql As String
        Dim resultList As IList(Of RegistroIvaProgressivo) = New List(Of RegistroIvaProgressivo)

        sql = GetSqlSelectString(Nothing) &
            " WHERE A.""U_Anno"" = " & anno.ToString & " AND " &
            "A.""U_Periodo"" = '" & SqlText(periodo) & "' " &
            " ORDER BY A.""U_Anno"", A.""U_Periodo"""
        Try
            Dim data = B1Helper.ExecuteQueryAsNetRecordset(sql)
            For Each row In data.Rows
                Dim temp As RegistroIvaProgressivo = DataReaderToClass(row)
                resultList.Add(temp)
            Next
            Return resultList
        Catch ex As LastSqlException
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex.InnerException, sql)
        End Try
    End Function

    ''' <summary>
    ''' Text fields are taken from Value and numeric fields through GetIntValue.
    ''' </summary>
    Private Shared Function DataReaderToClass(row As B1RecordsetStructure.RecordsetRow) As RegistroIvaProgressivo
        Return New RegistroIvaProgressivo With {
            .Id = row.GetField("Code").Value,
            .CodiceRegistroIva = row.GetField("U_CodRegIva").Value,
            .DescrizioneRegistroIva = row.GetField("DesRegIva").Value,
            .Periodo = row.GetField("U_Periodo").Value,
            .Anno = row.GetField("U_Anno").GetIntValue,
            .PaginaIniziale = row.GetField("U_PaginaInizio").GetIntValue,
            .PaginaFinale = row.GetField("U_PaginaFine").GetIntValue
        }
    End Function

    Public Shared Sub Crea(progressivo As RegistroIvaProgressivo)
        Dim sql As String = ""
        ' The key is fetched before the insert and used as both Code and Name of the new row.
        Dim code = UserTableDM.GetNextCodice("@BRABENEX_REGIVAPROGR")

        Try
            sql = "INSERT INTO ""@BRABENEX_REGIVAPROGR"" (""Code"", ""Name"", ""U_CodRegIva"", ""U_Periodo"", ""U_Anno"", ""U_PaginaInizio"", ""U_PaginaFine"") " &
                "VALUES ('" & code & "', '" & code & "', '" & SqlText(progressivo.CodiceRegistroIva) & "', '" & SqlText(progressivo.Periodo) & "', " &
                progressivo.Anno.ToString & ", " & progressivo.PaginaIniziale.ToString & ", " &
                progressivo.PaginaFinale.ToString & ")"

            B1Helper.ExecuteQuery(sql)

        Catch ex As Exception
            ' The message is the full text of the caught exception, not the method name used by
            ' the read methods.
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try

    End Sub

    ''' <summary>
    ''' Changes only the last page of the record whose Code matches id; the other fields are
    ''' untouched.
    ''' </summary>
    Public Shared Sub AggiornaPaginaFinale(id As String, paginaFinale As Integer)
        Dim sql = ""
        Try
            sql = "UPDATE ""@BRABENEX_REGIVAPROGR"" SET ""U_PaginaFine"" = " & paginaFinale & " WHERE ""Code"" = '" & SqlText(id) & "'"
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try
    End Sub

    Public Shared Sub Elimina(id As String)
        Dim sql = ""
        Try
            sql = "DELETE FROM ""@BRABENEX_REGIVAPROGR"" WHERE ""Code"" = '" & SqlText(id) & "'"
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, sql)
        End Try
    End Sub

    ''' <summary>
    ''' Orders the register's records by year descending, then period descending, and takes the
    ''' first. Example: periods "01" and "02" of the same year return "02". A register with no
    ''' records yields a RegistroIvaProgressivoSconosciuto instead of Nothing.
    ''' </summary>
    Public Shared Function GetLast(codRegistro As String) As RegistroIvaProgressivo
        Dim sql As String
        sql = GetSqlSelectString(1) &
            "WHERE A.""U_CodRegIva"" = '" & SqlText(codRegistro) & "' " &
            "ORDER BY A.""U_Anno"" DESC, A.""U_Periodo"" DESC"
        Try
            Dim data = B1Helper.ExecuteQueryAsNetRecordset(sql)
            If data.Rows.Any Then
                Return DataReaderToClass(data.Rows.First)
            Else
                Return New RegistroIvaProgressivoSconosciuto()
            End If
        Catch ex As LastSqlException
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex.InnerException, sql)
        End Try
    End Function

End Class
