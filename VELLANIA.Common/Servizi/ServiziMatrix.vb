' Turns a UI matrix into a .NET object: all of its content is serialized to XML, and XmlSerializer
' reads that XML back as the XmlStructure Matrix type.
Imports System.Xml.Serialization
Imports VELLANIA.Common.XmlStructure

Namespace Servizi

	Public Class ServiziMatrix

		Public Shared Function GetNetMatrix(ByVal m As SAPbouiCOM.Matrix) As VELLANIA.Common.XmlStructure.Matrix
			Dim xs As XmlSerializer = New XmlSerializer(GetType(Matrix))
			Dim xmlString As String = m.SerializeAsXML(SAPbouiCOM.BoMatrixXmlSelect.mxs_All)
			Dim sr As New System.IO.StringReader(xmlString)
			Return CType(xs.Deserialize(sr), Matrix)
		End Function

	End Class

End Namespace
