' Manages historical field values that are valid over a date range for a given key, table and
' group. Derived classes provide storage through Elimina, Aggiorna, Salva and EseguiQuery, and the
' base builds ValoreStoricoCampoQuery objects to run through EseguiQuery. These queries serve
' lookups at a date or over a range, and the overlap check inside Valida, which records the first
' failure reason for MessaggioValidazione. Other helpers read pipe-separated field descriptors
' whose parts are located by the POSIZIONE constants.
Imports PRINOFEN.Common.Core
Imports PRINOFEN.Common.Data.Access

Namespace Servizi

    Public MustInherit Class ServiziValoreStoricoCampoBase

        Protected _MessaggioValidazione As String

        Public ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

#Region "Costanti"

        ''' <summary>
        ''' Positions in a pipe-separated descriptor such as "Prezzo|Price|DECIMAL|1|2": name,
        ''' description, type, 'from' value, 'to' value.
        ''' </summary>
        Private Const POSIZIONE_NOME_CAMPO As Integer = 0
        Private Const POSIZIONE_DESCRIZIONE_CAMPO As Integer = 1
        Private Const POSIZIONE_TIPO_CAMPO As Integer = 2
        Private Const POSIZIONE_VALORE_DA_CAMPO As Integer = 3
        Private Const POSIZIONE_VALORE_A_CAMPO As Integer = 4

#End Region

#Region "Crud"

        Public MustOverride Sub Elimina(val As ValoreStoricoCampo)
        Public MustOverride Sub Aggiorna(val As ValoreStoricoCampo)
        Public MustOverride Sub Salva(val As ValoreStoricoCampo)
        Public MustOverride Function EseguiQuery(q As ValoreStoricoCampoQuery) As IList(Of ValoreStoricoCampo)

#End Region

#Region "Validazione"

        ''' <summary>
        ''' Field checks come first and the overlap check last, because only that one queries
        ''' storage through EseguiQuery. An end date equal to the start date is accepted, since only
        ''' an AData earlier than DaData fails.
        ''' </summary>
        Public Function Valida(e As ValoreStoricoCampo) As Boolean

            _MessaggioValidazione = ""

            If (e.DaData = Nothing) Then
                _MessaggioValidazione = "'Da data' non impostata."
                Return False
            End If

            If e.AData IsNot Nothing AndAlso (e.AData < e.DaData) Then
                _MessaggioValidazione = "'Da data' non può essere successiva a 'A data'"
                Return False
            End If

            If String.IsNullOrWhiteSpace(e.Chiave) Then
                _MessaggioValidazione = "Nessun valore impostato per la chiave."
                Return False
            End If

            If String.IsNullOrWhiteSpace(e.NomeTabella) Then
                _MessaggioValidazione = "Tabella non indicata."
                Return False
            End If

            If Not ValidaDettagli(e) Then Return False

            If Not ValidaEsisteIntervalloSovrapposto(e) Then
                _MessaggioValidazione = "Valore storico già inserito per il range di date indicato."
                Return False
            End If

            'Tutto ok 
            Return True

        End Function

        ''' <summary>
        ''' Verifica che tutti i campi dei dettagli siano impostati correttamente.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        Friend Function ValidaDettagli(e As ValoreStoricoCampo) As Boolean

            ' Each detail needs a field name and a data type; a value with no details passes both
            ' this loop and the duplicate check.
            For Each det In e.Dettagli
                If String.IsNullOrWhiteSpace(det.NomeCampo) Then
                    _MessaggioValidazione = "Nome campo non impostato."
                    Return False
                End If

                If det.TipoDato Is Nothing Then
                    _MessaggioValidazione = "Tipo dato campo non impostato."
                    Return False
                End If
            Next

            'Controlli sui duplicati
            If e.Dettagli.GroupBy(Function(d) d.NomeCampo.ToUpper) _
                .Where(Function(g) g.Count > 1) _
                .Select(Function(x) x.Key).ToList.Any Then
                ' Names are compared after ToUpper, so "Prezzo" and "PREZZO" count as duplicates.
                _MessaggioValidazione = "Campi duplicati."
                Return False
            End If

            Return True

        End Function

#End Region

#Region "Check Validazioni sul salvataggio"

        ''' <summary>
        ''' Controlla che all'interno dello stesso range di date non vi siano già inseriti campi storici
        ''' con la stessa chiave, tabella e gruppo. 
        ''' Se trovato un intervallo sovrapposto, ritorna False
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        Protected Function ValidaEsisteIntervalloSovrapposto(e As ValoreStoricoCampo) As Boolean

            ' Only key, table and group filter the query, so every stored record for that
            ' combination is returned and the date comparison is left to IsIntervalloSovrapposto.
            Dim q As New ValoreStoricoCampoQuery

            q.Chiave = e.Chiave
            q.NomeTabella = e.NomeTabella
            q.NomeGruppo = e.NomeGruppo

            Dim records As IList(Of ValoreStoricoCampo) = EseguiQuery(q)

            Return Not IsIntervalloSovrapposto(e, records)

        End Function

#End Region


#Region "Query"

        ''' <summary>
        ''' Returns the first record EseguiQuery yields for the date; when nothing matches, a
        ''' ValoreStoricoCampoSconosciuto is returned instead of an empty result.
        ''' </summary>
        Public Function GetValoreInData(tabella As String, chiave As String, gruppo As String, dt As DateTime) As ValoreStoricoCampo

            Dim q As New ValoreStoricoCampoQuery
            q.ValoreInData = dt
            q.Chiave = chiave
            q.NomeGruppo = gruppo
            q.NomeTabella = tabella
            Dim lst As IList(Of ValoreStoricoCampo) = EseguiQuery(q)

            If lst.Count > 0 Then
                Return lst(0)
            Else
                Return New ValoreStoricoCampoSconosciuto()
            End If

        End Function

        Public Function GetValoreInIntervallo(tabella As String, chiave As String, gruppo As String, daData As DateTime, aData As Date?) As IList(Of ValoreStoricoCampo)

            Dim q As New ValoreStoricoCampoQuery
            q.Chiave = chiave
            q.NomeGruppo = gruppo
            q.NomeTabella = tabella
            ' A Nothing aData is passed on unchanged inside the interval, leaving its meaning to
            ' the derived EseguiQuery.
            Dim intv As New ValoreStoricoCampoQuery.IntervalloDate
            intv.DaData = daData
            intv.AData = aData

            q.ValoreInIntervallo = intv

            Return EseguiQuery(q)

        End Function

#End Region

#Region "Controllo esistenza di record sovrapposti"

        ''' <summary>
        ''' Verifica se l'intervallo 'e' è sovrapposto ad uno qualsiasi contenuto nella lista dei valori
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="valori"></param>
        ''' <returns></returns>
        Public Function IsIntervalloSovrapposto(e As ValoreStoricoCampo, valori As IList(Of ValoreStoricoCampo)) As Boolean

            ' Records with the same Id as e are skipped, so an existing record is not compared
            ' with itself. With no end date, e overlaps any open-ended record and any record
            ' ending after e.DaData: with e starting on day 10, a record for days 1–15 overlaps
            ' and one for days 1–10 does not. With an end date, an open-ended record overlaps if
            ' it starts before e.AData, and a closed one overlaps if it ends after e.DaData and
            ' starts before e.AData. The comparisons are strict, so for e on days 10–20 a record
            ' on days 20–30 does not overlap.
            If e.AData Is Nothing Then
                'SENZA come data finale di intervallo
                '        (v.0)
                ' <----------- >
                '...................< ... 

                Return valori.Any(Function(v) v.Id <> e.Id AndAlso (v.AData IsNot Nothing AndAlso v.AData > e.DaData OrElse v.AData Is Nothing))

            Else
                'CON data finale intervallo

                Return valori.Any(Function(v) v.Id <> e.Id AndAlso (
                           (
                           (Not v.AData.HasValue And v.DaData < e.AData.Value) _
                           OrElse
                            (
                                  v.AData IsNot Nothing _
                                  AndAlso (e.DaData < v.AData.Value _
                                  And v.DaData < e.AData.Value)
                             )
                             )
                        ))
            End If

        End Function

#End Region

#Region "Classe ValorCampoStorico"

        ''' <summary>
        ''' Returns the first part of the descriptor, the field name; a string with no pipe is
        ''' returned whole.
        ''' </summary>
        Public Function GetNomeCampo(campoSingolo As String) As String
            Dim elems As String() = campoSingolo.Split("|")
            If elems.Length >= 0 Then
                Return elems(ServiziValoreStoricoCampoBase.POSIZIONE_NOME_CAMPO)
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Descriptors with fewer than two parts yield an empty description.
        ''' </summary>
        Public Function GetDescrizioneCampo(campoSingolo As String) As String

            Dim elems As String() = campoSingolo.Split("|")
            If elems.Length >= 2 Then
                Return elems(ServiziValoreStoricoCampoBase.POSIZIONE_DESCRIZIONE_CAMPO)
            Else
                Return String.Empty
            End If

        End Function

        ''' <summary>
        ''' Reads the third part, trimming trailing spaces and ignoring case. INTEGER, DECIMAL and
        ''' DATE map to their types, and any other text maps to String. The descriptor needs at
        ''' least three parts, otherwise the index throws.
        ''' </summary>
        Public Function GetTipoCampo(campoSingolo As String) As Type
            Dim elems As String() = campoSingolo.Split("|")
            Dim t As String = elems(ServiziValoreStoricoCampoBase.POSIZIONE_TIPO_CAMPO).TrimEnd.ToUpper
            Select Case t
                Case "INTEGER"
                    Return GetType(Integer)
                Case "DECIMAL"
                    Return GetType(Decimal)
                Case "DATE"
                    Return GetType(DateTime)
                Case Else
                    Return GetType(String)
            End Select
        End Function

        ''' <summary>
        ''' The type is read before the length check, so three parts are required. With exactly
        ''' three parts the method returns an empty string; otherwise the fourth part is converted
        ''' with Convert.ChangeType, so "1|x|INTEGER|5" gives the Integer 5.
        ''' </summary>
        Public Function GetValoreDa(campoSingolo As String) As Object
            Dim elems As String() = campoSingolo.Split("|")
            Dim t As Type = GetTipoCampo(campoSingolo)

            If elems.Length >= 4 Then
                Return Convert.ChangeType(elems(ServiziValoreStoricoCampoBase.POSIZIONE_VALORE_DA_CAMPO), t)
            Else
                Return String.Empty
            End If

        End Function

        ''' <summary>
        ''' Works like GetValoreDa but reads the fifth part, so a descriptor with only a 'from'
        ''' value returns an empty string here.
        ''' </summary>
        Public Function GetValoreA(campoSingolo As String) As Object
            Dim elems As String() = campoSingolo.Split("|")
            Dim t As Type = GetTipoCampo(campoSingolo)

            If elems.Length >= 5 Then
                Return Convert.ChangeType(elems(ServiziValoreStoricoCampoBase.POSIZIONE_VALORE_A_CAMPO), t)
            Else
                Return String.Empty
            End If

        End Function

#End Region

    End Class

End Namespace
