Imports System.IO
Imports System.Xml.Serialization
Imports VELLANIA.Common.XmlStructure.B1DataTableStructure

Namespace Servizi
    Public Class ServiziDataTable

        ''' <summary>
        ''' Serializes the UI DataTable to XML using the dxs_DataOnly option. It then deserializes
        ''' that XML into the B1DataTableStructure.DataTable class, so the XML layout must match
        ''' that class's serialization mapping.
        ''' </summary>
        Public Shared Function GetDotNetDataTable(ByVal sapDt As SAPbouiCOM.DataTable) As VELLANIA.Common.XmlStructure.B1DataTableStructure.DataTable
            Dim xs As New XmlSerializer(GetType(VELLANIA.Common.XmlStructure.B1DataTableStructure.DataTable))
            Dim s As String = sapDt.SerializeAsXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly)

            Dim mydt As VELLANIA.Common.XmlStructure.B1DataTableStructure.DataTable
            ' Using disposes the reader after deserialization. An XML document that does not fit
            ' the class makes Deserialize throw an InvalidOperationException.
            Using reader As TextReader = New StringReader(s)
                mydt = CType(xs.Deserialize(reader), VELLANIA.Common.XmlStructure.B1DataTableStructure.DataTable)
            End Using

            Return mydt
        End Function

    End Class
End Namespace
