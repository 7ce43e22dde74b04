' Computes numeric codes for user tables. GetMaxCodiceUT reads MAX(Code) from the named table.
' GetNextCodice formats that maximum plus one as eight zero-padded digits, the same scheme
' EccezioniDM.Crea uses for its row keys.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class UserTableDM

    Public Shared Function GetMaxCodiceUT(tableName As String) As Integer

        Dim result As Integer
        Dim rec As SAPbobsCOM.Recordset
        rec = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        ' The table name is placed between double quotes as given, so it must already be the exact
        ' SQL table name.
        Dim sql As String = String.Format("SELECT MAX(""Code"") AS ""Max"" FROM ""{0}""", tableName)

        Try

            rec.DoQuery(sql)
            If rec.EoF Then
                Return 0
            End If
            ' An empty table, or a non-numeric maximum such as 'A1', yields 0, so GetNextCodice
            ' then returns '00000001'.
            Dim max As String = rec.Fields.Item("Max").Value.ToString
            If IsNumeric(max) Then
                Return CInt(max)
            End If
            Return 0

        Catch ex As Exception
            Throw New LastSqlException("Errore nella procedura '" & Reflection.MethodBase.GetCurrentMethod.Name & "'", ex, sql)
        Finally
            ComUtils.Release(rec)
        End Try

    End Function

    Public Shared Function GetNextCodice(tableName As String) As String
        Return (GetMaxCodiceUT(tableName) + 1).ToString("00000000")
    End Function

End Class
End Namespace
