' Exposes B1Helper's conversions into the XmlStructure recordset type, either of an existing DI
' API recordset or of the result of a SQL query.
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziRecordset

		Public Shared Function GetNetRecordset(ByVal rec As SAPbobsCOM.Recordset) As VELLANIA.Common.XmlStructure.B1RecordsetStructure.Recordset
			Return B1Helper.GetNetRecordset(rec)
		End Function

		Public Shared Function ExecuteQueryAsNetRecordset(ByVal sql As String) As VELLANIA.Common.XmlStructure.B1RecordsetStructure.Recordset
			Return B1Helper.ExecuteQueryAsNetRecordset(sql)
		End Function

	End Class

End Namespace
