' Looks up the numeric id of a named key on a table by delegating to UserKeyDM.
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziUserKey

		Public Shared Function GetKeyIdByName(ByVal tableName As String, ByVal keyName As String) As Integer
			Return UserKeyDM.GetKeyIdByName(tableName, keyName)
		End Function

	End Class

End Namespace
