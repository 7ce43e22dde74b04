' Manages bulk-payment batches ("distinte"), passing every read and write to
' DistintaPagamentoMassivoDM. Removing rates from a batch is a two-step path. First, the private
' validator loads the batch and checks it. Then the deletion runs only if the checks pass. A
' failed check becomes a ValidationException that carries the validator's message, and unlocking a
' batch is refused once the batch is closed.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Friend Class ServiziDistintaPagamentoMassivo

	''' <summary>
	''' Returns True only when every check passes. Otherwise it stops at the first failure, writes
	''' the reason into msgValidazione and returns False.
	''' </summary>
	Private Shared Function ValidaRimuoviRataDaDistinta(idDistinta As String, idRateDistinta As IEnumerable(Of String), ByRef msgValidazione As String) As Boolean
		msgValidazione = ""
		Dim dist As DistintaPagamentoMassivo = GetByKey(idDistinta)

		' distinta inesistente
		If TypeOf dist Is DistintaPagamentoMassivoSconosciuta Then
			msgValidazione = String.Format("Distinta {0} non trovata.", idDistinta)
			Return False
		End If

		' devono avere tutti gli identificativi dentro la distinta
		For Each RateId In idRateDistinta
			' Each requested id must match the Id of one of the batch's loaded rates.
			If Not dist.Rate.Any(Function(r) r.Id = RateId) Then
				msgValidazione = String.Format("La rata {0} non fa' parte della distinta {1}.", RateId, idDistinta)
				Return False
			End If
		Next

		' non devono essere tutti gli elementi in distinta: casomai va' poi eliminata la distinta
		If idRateDistinta.Count = dist.Rate.Count Then
			msgValidazione = String.Format("Non è possibile rimuovere TUTTE le rate dalla distinta {0}: effettuare direttamente l'eliminazione dell'intera distinta.", idDistinta)
			Return False
		End If

		Return True
	End Function
	'----------------------------------------------------------------------------
	Public Shared Function GetDistinte(tipoPagamento As DistintaPagamentoMassivo.EnTipoPagamento, soloAperte As Boolean) As IList(Of DistintaPagamentoMassivo)
		Return DistintaPagamentoMassivoDM.GetDistinte(tipoPagamento, soloAperte)
	End Function
	'----------------------------------------------------------------------------
	Public Shared Function GetByKey(idDistinta As String) As DistintaPagamentoMassivo
		Return DistintaPagamentoMassivoDM.GetByKey(idDistinta)
	End Function
	'----------------------------------------------------------------------------
	Public Shared Sub SbloccaDistinta(idDistinta As String)
		Dim dist As DistintaPagamentoMassivo = GetByKey(idDistinta)
		' Only a batch that is not closed can be unlocked, and the cleared flag is saved straight
		' away.
		If dist.Chiusa Then
			Throw New ValidationException(String.Format("Operazione impossibile: la distinta {0} è chiusa.", idDistinta))
		Else
			dist.Bloccata = False
			DistintaPagamentoMassivoDM.Aggiorna(dist)
		End If
	End Sub
	'----------------------------------------------------------------------------
	Friend Shared Sub Aggiorna(dist As DistintaPagamentoMassivo)
		DistintaPagamentoMassivoDM.Aggiorna(dist)
	End Sub
	'----------------------------------------------------------------------------
	Friend Shared Sub RimuoviRateDaDistinta(idDistinta As String, idRateDistinta As IEnumerable(Of String))

		Dim Msg As String = ""
		' Validation runs before deletion, so a rejected request removes no rates.
		If ValidaRimuoviRataDaDistinta(idDistinta, idRateDistinta, Msg) Then
			' eliminiamo gli elementi indicati dalla distinta
			DistintaPagamentoMassivoDM.EliminaDistintaRate(idRateDistinta)
		Else
			Throw New ValidationException(Msg)
		End If

	End Sub
	'----------------------------------------------------------------------------
End Class
