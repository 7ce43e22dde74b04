' Looks up the IndexID in CSHS for a given form type, item and column, with single quotes doubled
' in each value. It returns -1 when no row matches.
Namespace DAL
Public Class FormattedSearchDM

    Public Shared Function GetIndex(formType As String,
                                    itemID As String,
                                    columnID As String) As Integer

        Dim sql As String = String.Format("SELECT ""IndexID"" FROM ""CSHS"" WHERE ""FormID"" = '{0}' AND ""ItemID"" = '{1}' AND ""ColID"" ='{2}'",
                                          Replace(formType, "'", "''"),
                                          Replace(itemID, "'", "''"),
                                          Replace(columnID, "'", "''"))

        Dim rec As SAPbobsCOM.Recordset
        rec = B1Helper.ExecuteQuery(sql)

        Try

            rec.DoQuery(sql)

            If rec.EoF Then
                Return -1
            End If

            ' Only the first matching row is read. Failures inside the Try, from the query or from
            ' the integer conversion, are wrapped in LastSqlException with the SQL text. The
            ' recordset is released in Finally, including on the -1 return.
            Return CInt(rec.Fields.Item("IndexID").Value)

        Catch ex As Exception
            Throw New LastSqlException("Errore nella procedura '" & Reflection.MethodBase.GetCurrentMethod.Name & "'", ex, sql)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(rec)
        End Try

    End Function

End Class
End Namespace
