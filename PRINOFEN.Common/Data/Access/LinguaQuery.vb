' Holds a language code filter that defaults to String.Empty.
Namespace Data.Access
Public Class LinguaQuery
	Public Codice As String = String.Empty
End Class
End Namespace
