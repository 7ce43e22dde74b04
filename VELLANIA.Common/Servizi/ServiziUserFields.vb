' Returns the field names that UserFieldsDM lists for the given table id.
Imports System.Collections.Generic
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziUserFields

		Public Shared Function GetFieldsList(ByVal tableID As String) As IEnumerable(Of String)
			Return UserFieldsDM.GetFieldsList(tableID)
		End Function

	End Class

End Namespace
