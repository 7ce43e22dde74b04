' Reads every row of the country table OCRY through B1Helper.ExecuteQuery and maps each one to a
' BO.Country, copying Code, Name and UICCode as strings. If the query fails, the error is rethrown
' as a LastSqlException that carries the SQL text. The rows are read forward with MoveNext until
' EoF, so an empty table gives an empty list.
Namespace DAL
Public Class CountryDM

    Public Shared Function GetAll() As IList(Of BO.Country)

        Dim result As New List(Of BO.Country)

        Dim sql As String = "SELECT * FROM OCRY"
        Dim rec As SAPbobsCOM.Recordset
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try


        While Not rec.EoF

            Dim paese As BO.Country = DataReaderToClass(rec)
            result.Add(paese)

            rec.MoveNext()

        End While

        Return result

    End Function

    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As BO.Country

        Dim result As New BO.Country

        With rec.Fields

            result.Code = .Item("Code").Value.ToString
            result.Name = .Item("Name").Value.ToString
            result.UICCode = .Item("UICCode").Value.ToString

        End With

        Return result

    End Function

End Class
End Namespace
