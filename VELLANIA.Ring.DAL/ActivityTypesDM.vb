Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

''' <summary>
''' The ERP's activity types, in code order.
''' </summary>
Public Class ActivityTypesDM

    Public Shared Function GetAll() As IList(Of ActivityType)
        Dim lista As New List(Of ActivityType)
        Dim sql As String = "SELECT ""Code"", ""Name"" FROM ""OCLT"" ORDER BY ""Code"""
        Try
            Dim rs = B1Helper.ExecuteQuery(sql)
            ' An empty OCLT leaves the loop at once, so callers get an empty list rather than
            ' Nothing.
            While Not rs.EoF
                lista.Add(New ActivityType With {.Code = CInt(rs.Fields.Item("Code").Value), .Name = CStr(rs.Fields.Item("Name").Value)})
                rs.MoveNext()
            End While
        Catch ex As Exception
            ' Any failure, including a conversion error on one row, is rethrown with the query
            ' text and the partly filled list is discarded.
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
        Return lista
    End Function

End Class
