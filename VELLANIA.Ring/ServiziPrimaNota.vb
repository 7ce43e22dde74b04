''' <summary>
''' Validates the competence period dates for ratei/risconti and stores any failure text in a shared
''' field that callers read through MessaggioValidazione after a False result. An account-level rule
''' from the chart of accounts is checked first, then the general date rules are delegated to
''' ServiziDocumento.
''' </summary>
Public Class ServiziPrimaNota

	''' <summary>
	''' Holds the last failure message; successful calls leave it unchanged.
	''' </summary>
	Private Shared _MessaggioValidazione As String = ""
	Public Shared ReadOnly Property MessaggioValidazione As String
		Get
			Return _MessaggioValidazione
		End Get
	End Property

	Friend Shared Function ValidaDateCompetenzaRateiRisconti(ByVal crea As Boolean, ByVal codiceContoCoge As String, ByVal rateoRisconto As Boolean, ByVal dataInizio As Date?, ByVal dataFine As Date?) As Boolean

		' The account lookup runs only when creating, the blocking parameter is on, and an account
		' code is given.
		If crea And RingParams.RateiRisconti.BloccaCreazioneDocSenzaInfo And Not String.IsNullOrWhiteSpace(codiceContoCoge) Then
			With CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oChartOfAccounts), SAPbobsCOM.ChartOfAccounts)
				If .GetByKey(codiceContoCoge) Then
					With .UserFields.Fields.Item("U_RING_RR_RichIns")
						' The field's value is read only when IsNull is 0.
						If .IsNull = 0 Then
							If CType(.Value, String) = "Y" Then
								If dataInizio Is Nothing OrElse dataFine Is Nothing Then
									_MessaggioValidazione = $"Il conto co.ge. {codiceContoCoge} richiede l'inserimento del periodo di competenza dei ratei/risconti."
									' Nothing converts to False for the Boolean result.
									Return Nothing
								End If
							End If
						End If
					End With
				End If
			End With
		End If

		' The delegate's message is copied so callers need to read only this class.
		If Not ServiziDocumento.ValidaDateCompetenzaRateiRisconti(rateoRisconto, dataInizio, dataFine) Then
			_MessaggioValidazione = ServiziDocumento.MessaggioValidazione
			Return Nothing
		End If

		Return True

	End Function

End Class
