' Reads period categories from OACP and maps them to BO.PeriodCategory through a shared
' DataReaderToClass. GetAll lists every row with the newest Year first. GetByKey and GetByCategory
' return one row, or a new PeriodCategorySconosciuto when none matches. GetDataInizioPeriodo
' returns only a start date. Query failures become a LastSqlException with the SQL text, and the
' recordsets are not released here.
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL

Namespace DAL
Public Class PeriodsCategoryDM

#Region "CRUD"

    Public Shared Function GetAll() As IList(Of BO.PeriodCategory)

        Dim result As New List(Of BO.PeriodCategory)
        Dim rec As Recordset

        Dim sql = "SELECT * FROM ""OACP"" ORDER BY ""Year"" DESC"
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        While Not rec.EoF

            Dim ut As BO.PeriodCategory = DataReaderToClass(rec)
            result.Add(ut)

            rec.MoveNext()

        End While

        Return result

    End Function


    Public Shared Function GetByKey(absEntry As Integer) As BO.PeriodCategory

        Dim sql As String = "SELECT * FROM ""OACP"" WHERE ""AbsEntry"" = " & absEntry.ToString
        Dim rec As Recordset
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
        If rec.EoF Then
            Return New BO.PeriodCategorySconosciuto
        End If

        Return DataReaderToClass(rec)

    End Function


    Public Shared Function GetByCategory(category As String) As BO.PeriodCategory

        ' Single quotes in the category text are doubled. A Nothing category throws on Replace
        ' before any query runs.
        Dim sql As String = "SELECT * FROM ""OACP"" WHERE ""PeriodCat"" = '" & category.Replace("'", "''") & "'"
        Dim rec As Recordset
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
        If rec.EoF Then
            Return New BO.PeriodCategorySconosciuto
        End If

        Return DataReaderToClass(rec)

    End Function


    Private Shared Function DataReaderToClass(rec As Recordset) As BO.PeriodCategory

        Dim result As New BO.PeriodCategory

        With rec.Fields

            ' Fields are assigned without explicit conversion, so AbsEntry, Year, FinancYear and
            ' both dates rely on implicit conversion of the field values. A value that cannot
            ' convert throws here.
            result.AbsEntry = .Item("AbsEntry").Value
            result.Year = .Item("Year").Value
            result.PeriodName = .Item("PeriodName").Value.ToString
            result.FinancYear = .Item("FinancYear").Value
            result.FromPostingDate = .Item("F_RefDate").Value
            result.ToPostingDate = .Item("T_RefDate").Value

        End With

        Return result

    End Function

#End Region

    Public Shared Function GetDataInizioPeriodo(dataRiferimento As Date) As DateTime?

        Dim rec As Recordset

        ' Picks the category with the latest FinancYear on or before the reference date. For
        ' example, with FinancYear values at the start of two consecutive years and a reference
        ' date in the later year, the later start is returned. A date earlier than every
        ' FinancYear returns Nothing.
        Dim sql = "SELECT TOP 1 * FROM ""OACP"" WHERE ""FinancYear"" <= '" & dataRiferimento.ToSql & "' ORDER BY ""FinancYear"" DESC"
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        If rec.EoF Then
            Return Nothing
        End If

        Return CType(rec.Fields.Item("FinancYear").Value, Date)

    End Function

End Class
End Namespace
