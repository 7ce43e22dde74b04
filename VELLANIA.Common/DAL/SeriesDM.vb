' Reads document numbering series from NNM1 and the object types bound to a series from NNM3.
' GetAllDocumento maps each row of the deserialized recordset to a Series. GetDocumentsBySeries
' walks the COM recordset directly and releases it.
Imports System.Collections.Generic
Imports VELLANIA.Common.BO

Namespace DAL
Public Class SeriesDM

    Public Shared Function GetAllDocumento() As IList(Of Series)
        Dim res As New List(Of Series)
        ' Only document series (SeriesType 'D') are read, sorted by indicator descending and then
        ' by name.
        Dim sql As String = "SELECT ""Series"", ""SeriesName"", ""Indicator"" FROM ""NNM1"" WHERE ""SeriesType"" = 'D' ORDER BY ""Indicator"" DESC, ""SeriesName"""
        Dim rec As XmlStructure.B1RecordsetStructure.Recordset
        Try
            rec = DAL.B1Helper.ExecuteQueryAsNetRecordset(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        For Each row As XmlStructure.B1RecordsetStructure.RecordsetRow In rec.Rows
            Dim serie = DataReaderToClass(row)
            res.Add(serie)
        Next

        Return res
    End Function


    Public Shared Function GetDocumentsBySeries(idSerie As Integer) As IList(Of SAPbobsCOM.BoObjectTypes)
        Dim res As New List(Of SAPbobsCOM.BoObjectTypes)()
        Dim rec = DAL.B1Helper.ExecuteQuery("SELECT ""ObjectCode"" FROM ""NNM3"" WHERE ""Series"" = " & idSerie.ToString)
        Try
            While Not rec.EoF
                ' Each ObjectCode value is converted implicitly to BoObjectTypes.
                res.Add(rec.Fields.Item("ObjectCode").Value)
                rec.MoveNext()
            End While
        Finally
            ' The release sits in Finally, so the recordset is freed even if reading fails.
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(rec)
        End Try
        Return res
    End Function


    Private Shared Function DataReaderToClass(row As XmlStructure.B1RecordsetStructure.RecordsetRow) As Series
        Dim serie As New Series
        serie.Series = row.GetField("Series").GetIntValue
        serie.Name = row.GetField("SeriesName").Value
        serie.PeriodIndicator = row.GetField("Indicator").Value
        Return serie
    End Function

End Class
End Namespace
