' Returns the AliasID of every user-defined field that CUFD records for the given table ID. The
' table ID is quote-doubled, the COM recordset is read row by row, and it is released in Finally.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class UserFieldsDM

    Public Shared Function GetFieldsList(tableID As String) As IEnumerable(Of String)
        Dim rec As SAPbobsCOM.Recordset = Nothing
        Dim l As New List(Of String)
        Try
            rec = DAL.B1Helper.ExecuteQuery(String.Format("SELECT ""AliasID"" FROM ""CUFD"" WHERE ""TableID"" = '{0}'", Replace(tableID, "'", "''")))

            While Not rec.EoF
                l.Add(rec.Fields.Item("AliasID").Value)
                rec.MoveNext()
            End While
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(rec)
        End Try
        Return l
    End Function

End Class
End Namespace
