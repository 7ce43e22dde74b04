''' <summary>
''' Validates the group VAT settlement parameters of the current company and checks that every
''' listed controlled company is really configured as controlled. Valida runs the field checks and
''' then hands the list of controlled companies to ValidaSocietaControllate. Both stop at the first
''' failure, return False and put the reason in the ByRef message. GetParametri reads the stored
''' parameters through the DAL. VerificaConfigurazioneSocietaControllate logs in to each company
''' through the Service Layer, using passwords decrypted by DecriptaPasswordB1, and throws
''' ValidationException rather than returning a flag. Everything reads the ambient Context for the
''' current company database and the Ring parameters.
''' </summary>
Public Class ServiziParametriLiquidazioneIvaDiGruppo

    ''' <summary>
    ''' Convalida della classe di business 'Parametri di liquidazione IVA di gruppo'
    ''' </summary>
    ''' <param name="e">Classe da convalidare</param>
    ''' <param name="messaggioValidazione">Eventuale messaggio di errore se si verificasse un'anomalia in convalida</param>
    Public Shared Function Valida(ByVal e As BO.ParametriLiquidazioneIvaDiGruppo, ByRef messaggioValidazione As String) As Boolean
        ' The message is cleared first, so a True result always leaves an empty string behind.
        messaggioValidazione = ""

        ' For a company that is not the controlling one, both carry-over fields must stay at zero.
        ' Because this check runs before the sign checks, a negative value on such a company gets
        ' the "only for the controlling company" message instead of the "negative" one.
        If e.TipoSocieta <> BO.ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllante Then
            If e.CreditoPrecedente <> 0 Then
                messaggioValidazione = "Il credito precedente può essere valorizzato solo per la società controllante."
                Return False
            End If
            If e.UltimaPaginaPrecedente <> 0 Then
                messaggioValidazione = "L'ultima pagina precedente può essere valorizzata solo per la società controllante."
                Return False
            End If
        End If

        If e.CreditoPrecedente < 0 Then
            messaggioValidazione = "Il credito precedente non può essere negativo."
            Return False
        End If

        If e.UltimaPaginaPrecedente < 0 Then
            messaggioValidazione = "L'ultima pagina precedente non può essere negativa."
            Return False
        End If

        ' This runs only after the scalar fields pass, so the list checks never see an invalid
        ' credit or page number.
        If Not ValidaSocietaControllate(e, messaggioValidazione) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Approfondisce la convalida per verificare che ci siano effettivamente le società controllate durante la parametrizzazione
    ''' </summary>
    ''' <param name="e">Parametrizzazione da verificare</param>
    ''' <param name="messaggioValidazione">Eventuale messaggio di errore se si verificasse un'anomalia in convalida</param>
    Private Shared Function ValidaSocietaControllate(ByVal e As BO.ParametriLiquidazioneIvaDiGruppo, ByRef messaggioValidazione As String) As Boolean
        ' The method resets the message again because it reports its own failures independently of
        ' Valida.
        messaggioValidazione = ""

        ' A controlling company needs at least one controlled company, and any other type must
        ' have none. As a result, the loop below only does work for a controlling company.
        If e.TipoSocieta = BO.ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllante Then
            If Not e.SocietaControllate.Any Then
                messaggioValidazione = "Deve essere specificata almeno una società controllata."
                Return False
            End If
        Else
            If e.SocietaControllate.Any Then
                messaggioValidazione = "Non possono essere specificate società controllate se la società non è di tipo controllante."
                Return False
            End If
        End If

        ' Each entry is checked field by field in a fixed order, and only the first problem found
        ' is reported, prefixed with the database name.
        For Each societaControllata In e.SocietaControllate

            Dim nomeDatabase = societaControllata.NomeDatabase
            If String.IsNullOrWhiteSpace(nomeDatabase) Then
                messaggioValidazione = "Non è stato specificato il nome del database della società controllata."
                Return False
            End If

            ' The comparison ignores case, so "DB1" and "db1" count as the same company as the
            ' current one.
            If Context.Company.CompanyDB.Equals(nomeDatabase, StringComparison.InvariantCultureIgnoreCase) Then
                messaggioValidazione = $"{nomeDatabase}: non è possibile inserire la società controllante nell'elenco delle società controllate."
                Return False
            End If

            ' For a Date, comparing with Nothing tests for the default value (year 1). The
            ' add-on's NULL_DATE sentinel is rejected as well.
            If societaControllata.DataInizioAdesione = Nothing OrElse societaControllata.DataInizioAdesione = Common.AddOn.NULL_DATE Then
                messaggioValidazione = $"{nomeDatabase}: non è stata specificata la data di inizio adesione."
                Return False
            End If

            If societaControllata.DataInizioAdesione.Day <> 1 Then
                messaggioValidazione = $"{nomeDatabase}: la data di inizio adesione deve essere il primo giorno del mese."
                Return False
            End If

            If societaControllata.DataFineAdesione = Nothing OrElse societaControllata.DataFineAdesione = Common.AddOn.NULL_DATE Then
                messaggioValidazione = $"{nomeDatabase}: non è stata specificata la data di fine adesione."
                Return False
            End If

            ' The end date must be the last day of its month. For example, 30 April passes because
            ' DaysInMonth(year, 4) is 30, while 30 March fails because March has 31 days.
            If societaControllata.DataFineAdesione.Day <> Date.DaysInMonth(societaControllata.DataFineAdesione.Year, societaControllata.DataFineAdesione.Month) Then
                messaggioValidazione = $"{nomeDatabase}: la data di fine adesione deve essere l'ultimo giorno del mese."
                Return False
            End If

            ' Since the start is day 1 and the end is a month end, the shortest accepted span is a
            ' single whole month.
            If societaControllata.DataFineAdesione < societaControllata.DataInizioAdesione Then
                messaggioValidazione = $"{nomeDatabase}: la data di fine adesione non può essere antecedente alla data di inizio adesione."
                Return False
            End If

            ' Quarter alignment applies only when the global settlement mode is quarterly. Monthly
            ' mode needs nothing beyond the whole-month rule above.
            If Context.RingParams.LiquidazioneIVA.Modalita = BO.EnumModalitaIVA.Trimestrale Then
                Dim parametriLiquidazioneIVA = ServiziStampeFiscali.GetPeriodi(BO.EnumModalitaIVA.Trimestrale)

                ' The start month must be one of the MeseInizio values of the periods that
                ' GetPeriodi returns. The end month is checked the same way against MeseFine.
                If Not parametriLiquidazioneIVA.Select(Function(p) p.MeseInizio).Contains(societaControllata.DataInizioAdesione.Month) Then
                    messaggioValidazione = $"{nomeDatabase}: In caso di liquidazione IVA trimestrale il mese della data di inizio adesione deve coincidere con l'inizio di un trimestre."
                    Return False
                End If

                If Not parametriLiquidazioneIVA.Select(Function(p) p.MeseFine).Contains(societaControllata.DataFineAdesione.Month) Then
                    messaggioValidazione = $"{nomeDatabase}: In caso di liquidazione IVA trimestrale il mese della data di fine adesione deve coincidere con la fine di un trimestre."
                    Return False
                End If
            End If

            ' Only the presence of the user code and the password is checked here. Whether they
            ' actually work is tested later by VerificaConfigurazioneSocietaControllate.
            If String.IsNullOrWhiteSpace(societaControllata.CodiceUtenteB1) Then
                messaggioValidazione = $"{nomeDatabase}: non è stato specificato il codice utente."
                Return False
            End If

            If String.IsNullOrWhiteSpace(societaControllata.PasswordB1) Then
                messaggioValidazione = $"{nomeDatabase}: non è stata specificata la password."
                Return False
            End If

        Next

        ' Duplicates are found after trimming and lowercasing, so "Acme" and " acme " collide. The
        ' names are non-blank at this point because the loop above already rejected blank ones.
        ' All duplicated names are listed together in one message.
        Dim duplicatedCompanyDbs = e.SocietaControllate _
            .GroupBy(Function(s) s.NomeDatabase.ToLower().Trim()) _
            .Where(Function(g) g.Count > 1) _
            .Select(Function(g) g.Key) _
            .ToList
        If duplicatedCompanyDbs.Any Then
            messaggioValidazione = "Le seguenti società controllate sono presenti più di una volta: " & String.Join(", ", duplicatedCompanyDbs)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' This function passes straight through to the data layer and adds no validation.
    ''' </summary>
    Friend Shared Function GetParametri() As BO.ParametriLiquidazioneIvaDiGruppo
        Return DAL.ParametriLiquidazioneIvaDiGruppoDM.GetParametri
    End Function

    ''' <summary>
    ''' The stored PasswordB1 values are encrypted, and they are decrypted here only when a login
    ''' needs them.
    ''' </summary>
    Friend Shared Function DecriptaPasswordB1(ByVal passwordCriptata As String) As String
        Dim serviziCrittografia As New Common.Servizi.ServiziCrittografia("<ENCRYPTION_KEY>")
        Return serviziCrittografia.DecryptData(passwordCriptata)
    End Function

    ''' <summary>
    ''' A Service Layer base URL is required before any connection is attempted. Without it, the
    ''' check fails immediately rather than per company.
    ''' </summary>
    Public Shared Sub VerificaConfigurazioneSocietaControllate(ByVal parLiqIvaGrp As BO.ParametriLiquidazioneIvaDiGruppo)
        If String.IsNullOrWhiteSpace(Context.RingParams.ServiceLayer.BaseUrl) Then
            Throw New ValidationException("Non è possibile eseguire il test di connessione in quanto non è stato configurato l'URL del Service Layer nella parametrizzazione generale di Ring.")
        End If

        ' The companies are tested one after another, and the first failure stops the whole check.
        For Each societaControllata In parLiqIvaGrp.SocietaControllate
            Try
                ' The Using block disposes the connection on every exit path, including when a
                ' check below throws.
                Using conn As ServiceLayerClient.Connection.ServiceLayerConnection = DAL.SL.ConnectionHelper.BuildNewConnection(Context.RingParams.ServiceLayer, societaControllata.CodiceUtenteB1, DecriptaPasswordB1(societaControllata.PasswordB1), societaControllata.NomeDatabase, Nothing)
                    ' The async calls are blocked synchronously with GetAwaiter().GetResult(),
                    ' which keeps this Sub synchronous and rethrows the original exception rather
                    ' than an AggregateException.
                    conn.LoginAsync(Nothing).GetAwaiter.GetResult()
                    Dim parametriLiquidazioneIvaDiGruppoClient As New DAL.SL.Clients.ParametriLiquidazioneIvaDiGruppoClient(conn)
                    Dim tipoSocieta = parametriLiquidazioneIvaDiGruppoClient.GetTipoSocietaAsync(Nothing).GetAwaiter.GetResult()
                    ' The remote company's own parameters must report the type Controllata. A
                    ' missing value counts as misconfigured.
                    If Not tipoSocieta.HasValue OrElse tipoSocieta.Value <> BO.ParametriLiquidazioneIvaDiGruppo.EnTipoSocieta.Controllata Then
                        Throw New ValidationException($"La società '{societaControllata.NomeDatabase}' non è configurata come società controllata nella relativa parametrizzazione.")
                    End If
                    conn.LogoutAsync(Nothing).GetAwaiter.GetResult()
                End Using
            Catch ex As ValidationException
                ' A ValidationException is rethrown unchanged, so its message is not re-wrapped by
                ' the generic handler below.
                Throw
            Catch ex As Exception
                ' Any other failure, such as a login, network or decryption error, becomes a
                ' ValidationException that carries the database name and the full exception text.
                Throw New ValidationException($"Errore di connessione alla società '{societaControllata.NomeDatabase}': {Environment.NewLine}{ex.ToString}")
            End Try
        Next

    End Sub

End Class
