' Writes exceptions to a configurable table through EccezioniDM, tagged with the current company
' user. LogException(Exception) builds an Eccezione from the message, the base exception's
' message, the last company error and the stack traces of the whole inner-exception chain. It then
' passes that record to the overload, which writes it only when the table exists. Nothing is
' logged while no company connection is set.
Imports System.Text
Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi

	Public Class ServiziLog

		Public Shared Sub SetTabellaEccezioni(ByVal nometabella As String)
			EccezioniDM.SetTabellaEccezioni(nometabella)
		End Sub

		Public Shared Sub LogException(ByVal ex As Exception)
			If (AddOn.Company IsNot Nothing) Then
				Dim e As New Eccezione
				e.Messaggio = ex.Message & " " & ex.GetBaseException.Message
				e.Messaggio += BuildCompanyErrorString()
				e.Stack = FlattenExceptionStackTrace(ex)

				If TypeOf ex Is LastSqlException Then
					e.UltimoSql = CType(ex, LastSqlException).UltimoSql
				End If

				LogException(e)
			End If
		End Sub

		Public Shared Sub LogException(ByVal e As VELLANIA.Common.BO.Eccezione)
			e.Utente = AddOn.Company.UserName
			If (EccezioniDM.TabellaEccezioniEsiste) Then
				EccezioniDM.Crea(e)
			End If
		End Sub

		Private Shared Function BuildCompanyErrorString() As String
			Dim companyError = AddOn.GetLastCompanyErrorCodeAndDescription
			If (Not String.IsNullOrWhiteSpace(companyError)) Then
				companyError = ". " & companyError
			End If

			Return companyError
		End Function

		''' <summary>
		''' Stack traces are listed outermost first, with a --INNER EX-- line between each pair.
		''' </summary>
		Private Shared Function FlattenExceptionStackTrace(ByVal ex As Exception) As String
			Dim loop1 As Boolean = True
			Dim sb As New StringBuilder()

			While ex IsNot Nothing
				If Not loop1 Then
					sb.AppendLine("--INNER EX--")
				End If
				sb.AppendLine(ex.StackTrace)
				ex = ex.InnerException
				loop1 = False
			End While

			Return sb.ToString
		End Function

	End Class

End Namespace
