' Runs SQL through the SAP Business One DI API and can turn the result into a .NET object graph.
' ExecuteQuery hands back the live COM recordset, which the caller must release.
' ExecuteQueryAsNetRecordset wraps query failures in LastSqlException. It then converts the result
' through GetNetRecordset, which exports the recordset as fixed XML and deserializes it, and
' finally releases the COM recordset.
Imports System.IO
Imports System.Xml.Serialization
Imports VELLANIA.Common.XmlStructure.B1RecordsetStructure
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class B1Helper

    Public Shared Function ExecuteQuery(sql As String) As SAPbobsCOM.Recordset
        Dim rec As SAPbobsCOM.Recordset = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        rec.DoQuery(sql)
        Return rec
    End Function

    Public Shared Function GetNetRecordset(rec As SAPbobsCOM.Recordset) As XmlStructure.B1RecordsetStructure.Recordset

        Dim xml As String
        Dim recs As XmlStructure.B1RecordsetStructure.Recordset
        Dim xs As New XmlSerializer(GetType(XmlStructure.B1RecordsetStructure.Recordset))
        xml = rec.GetFixedXML(SAPbobsCOM.RecordsetXMLModeEnum.rxmData)

        Using sr As StringReader = New StringReader(xml)
            recs = xs.Deserialize(sr)
        End Using

        'Patch necessaria poichè il metodo GetFixedXML restituisce comunque una riga nonostante l'EOF del rs prodotto dalla query
        If recs.Rows.Any AndAlso rec.RecordCount = 0 Then
            recs.Rows = {}
        End If

        Return recs

    End Function

    Public Shared Function ExecuteQueryAsNetRecordset(sql As String) As XmlStructure.B1RecordsetStructure.Recordset

        'QUERY
        Dim rec As SAPbobsCOM.Recordset
        Try
            rec = ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.Message, ex, sql)
        End Try

        'CONVERTIRE IN RECORDSET
        Dim recs = GetNetRecordset(rec)
        ' Released after conversion, because the returned object no longer depends on the COM
        ' recordset.
        ComUtils.Release(rec)

        Return recs
    End Function

End Class
End Namespace
