' Reads the finish time of the latest backup of a named database from msdb.dbo.backupset and
' returns it as a DateTime, or Nothing when no backup is recorded. The database name goes through
' the ToSql extension before it is placed in the query.
Namespace DAL
Friend Class MsdbBackupSetDM

    Public Shared Function GetLastBackupDate(databaseName As String) As DateTime?

        ' CONVERT style 120 gives yyyy-mm-dd hh:mi:ss. The fixed positions used by the Substring
        ' calls below depend on this format.
        Dim sql As String = "SELECT CONVERT(VARCHAR, MAX(backup_finish_date), 120) AS DT " _
                            & "FROM msdb.dbo.backupset " _
                            & "WHERE database_name = '" & databaseName.ToSql & "'"
        Dim rec As SAPbobsCOM.Recordset
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        If rec.EoF Then
            Return Nothing
        End If
        ' MAX over no matching rows still returns one row, holding NULL. So this check, not EoF,
        ' is what catches a database that has no backups.
        If IsDBNull(rec.Fields.Item("DT").Value) Or rec.Fields.Item("DT").Value.ToString = "" Then
            Return Nothing
        End If

        Dim dataString As String = rec.Fields.Item("DT").Value.ToString
        ' Offsets 0, 5, 8, 11, 14 and 17 take the year, month, day, hour, minute and second out of
        ' the style-120 text.
        Return New DateTime( _
                                CInt(dataString.Substring(0, 4)),
                                CInt(dataString.Substring(5, 2)),
                                CInt(dataString.Substring(8, 2)),
                                CInt(dataString.Substring(11, 2)),
                                CInt(dataString.Substring(14, 2)),
                                CInt(dataString.Substring(17, 2))
                                )

    End Function

End Class
End Namespace
