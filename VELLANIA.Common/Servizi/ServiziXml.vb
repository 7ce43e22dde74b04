' Pulls single values, such as object keys, out of XML strings by XPath. GetNodeValueFromXml
' returns the value of the first child of the first match, or an empty string when the input, the
' node or its child is missing.
Imports System.Xml

Namespace Servizi

	Public Class ServiziXml

		Public Shared Function GetNodeValueFromXml(ByVal xmlString As String, ByVal nodeName As String) As String
			If (xmlString = "") Then Return ""

			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(xmlString)

			Dim node As XmlNode = xmlDoc.SelectSingleNode(nodeName)
			If (node Is Nothing) Then Return ""
			node = node.ChildNodes(0)
			If (node Is Nothing) Then Return ""

			Return node.Value
		End Function

		Public Shared Function GetDocumentEntryFromXml(ByVal xmlString As String) As Integer
			' An empty result makes CInt throw, so a missing DocEntry fails here instead of giving
			' zero.
			Return CInt(GetNodeValueFromXml(xmlString, "DocumentParams/DocEntry"))
		End Function

		Public Shared Function GetPrimaNotaJdtNumFromXml(ByVal xmlString As String) As Integer
			Return CInt(GetNodeValueFromXml(xmlString, "JournalEntryParams/JdtNum"))
		End Function

		Public Shared Function GetCardCodeFromXml(ByVal xmlString As String) As String
			Return GetNodeValueFromXml(xmlString, "BusinessPartnerParams/CardCode")
		End Function

	End Class

End Namespace
