' Finds the KeyId of a user key in OUKD by table name and key name, with single quotes doubled in
' both. It returns -1 when no key matches.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class UserKeyDM

    Public Shared Function GetKeyIdByName(tableName As String,
                                    keyName As String) As Integer

        Dim sql As String = String.Format("SELECT ""KeyId"" FROM ""OUKD"" WHERE ""TableName"" = '{0}' AND ""KeyName"" = '{1}'",
                                          Replace(tableName, "'", "''"),
                                          Replace(keyName, "'", "''"))

        Dim rec As SAPbobsCOM.Recordset
        rec = B1Helper.ExecuteQuery(sql)

        Try

            rec.DoQuery(sql)

            If rec.EoF Then
                Return -1
            End If

            ' Only the first matching row is read. Failures inside the Try are wrapped in
            ' LastSqlException with the SQL text, and the recordset is released in Finally,
            ' including on the -1 return.
            Return CInt(rec.Fields.Item("KeyId").Value)

        Catch ex As Exception
            Throw New LastSqlException("Errore nella procedura '" & Reflection.MethodBase.GetCurrentMethod.Name & "'", ex, sql)
        Finally
            ComUtils.Release(rec)
        End Try

    End Function

End Class
End Namespace
