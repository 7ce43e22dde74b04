' Lists every period indicator from OPID, highest first, through B1Helper's deserialized
' recordset. Each row is mapped to a PeriodIndicator that carries only its Indicator value.
Imports System.Collections.Generic
Imports VELLANIA.Common.BO

Namespace DAL
Public Class PeriodIndicatorDM

    Public Shared Function GetAll() As IList(Of PeriodIndicator)
        Dim res As New List(Of PeriodIndicator)
        Dim sql As String = "SELECT * FROM OPID ORDER BY ""Indicator"" DESC"
        Dim rec As XmlStructure.B1RecordsetStructure.Recordset
        Try
            rec = DAL.B1Helper.ExecuteQueryAsNetRecordset(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' No rows means an empty list, because GetNetRecordset clears the rows when RecordCount is
        ' 0.
        For Each row As XmlStructure.B1RecordsetStructure.RecordsetRow In rec.Rows
            Dim indicator = DataReaderToClass(row)
            res.Add(indicator)
        Next

        Return res
    End Function

    Private Shared Function DataReaderToClass(row As XmlStructure.B1RecordsetStructure.RecordsetRow) As PeriodIndicator
        Dim pi As New PeriodIndicator
        pi.Indicator = row.GetField("Indicator").Value
        Return pi
    End Function

End Class
End Namespace
