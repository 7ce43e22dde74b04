''' <summary>
''' Checks database connection settings, loads and saves the Ring parameters through other services,
''' and builds an ODBC connection string from the current company's server and database. The HANA
''' proxy driver or the SQL Server Native Client is chosen from the company context.
''' </summary>
Public Class ServiziParametri

	''' <summary>
	''' Returns True when the settings are valid; otherwise it sets messaggioValidazione and returns
	''' Nothing, which a Boolean function yields as False.
	''' </summary>
	Public Shared Function ValidaParametriConnessioneDb(ByVal pars As BO.Parametri.ParametriConnessioneDb, ByRef messaggioValidazione As String) As Boolean

		messaggioValidazione = ""


		' User and password must be set together: setting only one of them fails.
		If Not String.IsNullOrWhiteSpace(pars.Utente) OrElse Not String.IsNullOrWhiteSpace(pars.Password) Then
			If String.IsNullOrWhiteSpace(pars.Utente) OrElse String.IsNullOrWhiteSpace(pars.Password) Then
				messaggioValidazione = "Server, connessione database: impostare sia utente che password oppure non impostare nessuno dei due."
				Return Nothing
			End If
		End If

		' A non-empty connection string also requires both credentials.
		If Not String.IsNullOrWhiteSpace(pars.StringaConnessione) Then
			If String.IsNullOrWhiteSpace(pars.Utente) OrElse String.IsNullOrWhiteSpace(pars.Password) Then
				messaggioValidazione = "Server, connessione database: impostare le credenziali accesso."
				Return Nothing
			End If
		End If


		Return True

	End Function


	Public Shared Sub Carica()

		Servizi.Context.LoadRingParams()

	End Sub


	Public Shared Sub Salva()

		DAL.ParametriDM.Salva(RingParams)

	End Sub


	''' <summary>
	''' Restituisce la stringa di connessione dell'applicazione
	''' </summary>
	Public Shared Function GetStringaConnessione() As String

		Dim res As String

		Dim server As String = Common.AddOn.GetCompany().Server
		Dim companyDb As String = Common.AddOn.GetCompany().CompanyDB
		Dim driver As String

		If Common.Context.IsHana Then
			If Environment.Is64BitProcess Then
				driver = "{B1CRHPROXY};"
			Else
				driver = "{B1CRHPROXY32};"
			End If

			'Nel caso di hana con SL le stringhe sono in un formato diverso rispetto a DI
			If Servizi.Context.IsSAP10 Then
				' InStr is 1-based, so pos equals the 0-based index just after '@': for
				' "abc@node:30015", pos is 4 and server becomes "node:30015".
				Dim pos As Integer = InStr(server, "@")
				If pos > 0 Then server = server.Substring(pos)
			End If

			res = $"DRIVER={driver}SERVERNODE={server};DATABASE={companyDb};"

		Else

			driver = "{Sql Server Native Client 11.0}"

			res = $"Driver={driver};SERVER={server};DATABASE={companyDb};"

		End If

		Return res

	End Function


End Class
