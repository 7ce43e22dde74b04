' Decides whether an add-on may run, either as a time-limited demo or with a license key, and
' keeps the outcome in shared fields read through ErroreLicenza, Demo and GiorniRimanenti.
' ControllaLicenza loads the install record by add-on name, and ControllaLicenzaAPI runs it first,
' then also checks a separate API key. The fields are shared, so they reflect only the most recent
' check.
Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Licensing

Namespace Servizi

	Public Class ServiziLicenza

		Shared _Demo As Boolean
		Shared _GiorniRimanenti As Double
		Shared _ErroreLicenza As String = ""

		Public Shared ReadOnly Property ErroreLicenza As String
			Get
				Return _ErroreLicenza
			End Get
		End Property

		Public Shared ReadOnly Property Demo As Boolean
			Get
				Return _Demo
			End Get
		End Property

		Public Shared ReadOnly Property GiorniRimanenti As Double
			Get
				Return _GiorniRimanenti
			End Get
		End Property

		Public Shared Function ControllaLicenza(ByVal nomeAddon As String, ByVal cryptoString As String, ByVal demoDays As Integer, ByVal installationId As String, ByVal systemId As String) As Boolean
			Dim pattern As String = String.Format("Controllo licenza di {0} fallito per il seguente motivo:{1}", nomeAddon, Environment.NewLine)
			' Reset before any early return, so a failed check reports demo mode with zero days
			' whatever an earlier call left behind.
			_Demo = True
			_GiorniRimanenti = 0

			Dim aii = AddonsDM.GetByName(nomeAddon)
			If TypeOf aii Is AddonInstallInfoSconosciuto Then
				_ErroreLicenza = pattern & "Informazioni sull'installazione mancanti."
				Return False
			End If

			If String.IsNullOrWhiteSpace(aii.ChiaveLicenza) Then
				' An empty install field with no key is the state InvalidaDemo leaves, so it is
				' reported as an expired demo.
				If aii.Installazione.Trim = "" Then
					_ErroreLicenza = pattern & "Periodo demo scaduto."
					Return False
				End If

				Dim demoStartDate = ServiziCrittografia.DecryptDate(aii.Installazione, cryptoString)
				' A start date in the future cannot be right, so the demo is wiped and later
				' checks stop at the empty-field branch.
				If demoStartDate > Date.Today Then
					InvalidaDemo(aii)
					_ErroreLicenza = pattern & "Informazioni sull'installazione errate."
					Return False
				End If

				' Example: a start ten days ago with demoDays 30 gives 20 remaining, while a start
				' 30 or more days ago gives zero or less and ends the demo.
				_GiorniRimanenti = demoStartDate.AddDays(demoDays).Subtract(Date.Today).TotalDays
				If _GiorniRimanenti <= 0 Then
					InvalidaDemo(aii)
					_ErroreLicenza = pattern & "Periodo demo scaduto."
					Return False
				End If
			Else
				' The helper writes its own reason into _ErroreLicenza through the ByRef argument,
				' and the prefix is added afterwards.
				If Not LicensingHelper.Verifica_Chiave_SAP(aii.ChiaveLicenza, systemId, installationId, aii.NumeroUtenti, _ErroreLicenza) Then
					_ErroreLicenza = pattern & _ErroreLicenza
					Return False
				End If

				_Demo = False
			End If

			Return True
		End Function

		Public Shared Function ControllaLicenzaAPI(ByVal nomeAddon As String, ByVal cryptoString As String, ByVal demoDays As Integer, ByVal installationId As String, ByVal systemId As String) As Boolean
			If Not ControllaLicenza(nomeAddon, cryptoString, demoDays, installationId, systemId) Then
				Return False
			End If
			' Demo installs pass without any API key.
			If _Demo Then
				Return True
			End If

			Dim pattern As String = String.Format("Controllo licenza API di {0} fallito per il seguente motivo:{1}", nomeAddon, Environment.NewLine)
			Dim aii = AddonsDM.GetByName(nomeAddon)
			If String.IsNullOrWhiteSpace(aii.ChiaveLicenzaAPI) Then
				_ErroreLicenza = pattern & "chiave di licenza mancante."
				Return False
			End If

			If Not LicensingHelper.Verifica_Chiave_SAP(aii.ChiaveLicenzaAPI, systemId, installationId, aii.NumeroUtenti, _ErroreLicenza) Then
				_ErroreLicenza = pattern & _ErroreLicenza
				Return False
			End If

			Return True
		End Function

		Private Shared Sub InvalidaDemo(ByVal aii As AddonInstallInfo)
			aii.Installazione = ""
			AddonsDM.Aggiorna(aii)
		End Sub

	End Class

End Namespace
