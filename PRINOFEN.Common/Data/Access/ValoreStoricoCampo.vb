' Models a field-history header with its list of detail rows, each of which links back to a
' header. Both constructors set Id to -1 and the strings to String.Empty.
Imports PRINOFEN.Common.Core
Namespace Data.Access
Public Class ValoreStoricoCampoDettaglio
	Public Sub New()
		Id = -1
		NomeCampo = String.Empty
		DescrizioneCampo = String.Empty
		Valore = String.Empty
		' The header link starts as a new ValoreStoricoCampoSconosciuto rather than Nothing.
		ValoreStoricoTestata = New ValoreStoricoCampoSconosciuto
	End Sub

	Public Property Id As Integer
	Public Property IdGruppo As Integer
	Public Property NomeCampo As String
	Public Property DescrizioneCampo As String
	Public Property TipoDato As Type
	Public Property Valore As String
	Public Property ValoreStoricoTestata As ValoreStoricoCampo
End Class

Public Class ValoreStoricoCampo
	Public Sub New()
		Id = -1
		NomeTabella = String.Empty
		Chiave = String.Empty
		NomeGruppo = String.Empty
		CodiceUtenteModifica = String.Empty
		Dettagli = New List(Of ValoreStoricoCampoDettaglio)
	End Sub

	Public Property Id As Integer
	Public Property DaData As DateTime
	''' <summary>
	''' Only the end of the date range is nullable, while DaData always holds a value.
	''' </summary>
	Public Property AData As DateTime?
	Public Property NomeTabella As String
	Public Property Chiave As String
	Public Property NomeGruppo As String
	Public Property DataModifica As DateTime
	Public Property CodiceUtenteModifica As String
	Public Property Dettagli As List(Of ValoreStoricoCampoDettaglio)
End Class

End Namespace
