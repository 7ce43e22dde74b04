' Runs SQL through one shared connection and at most one shared transaction, both held in static
' fields and built from the provider factory chosen by ContextBase. Session calls Connect and
' BeginTrans when it opens, and Disconnect, CommitTrans or RollbackTrans when it closes. Those
' methods check Session's counters, so only the outermost close disconnects or ends the
' transaction. Each Execute method and CreateCommand binds its command to the current connection
' and open transaction, so Initialize and Connect must come first. AddNewPar builds typed
' parameters with normalized values.
Imports System.Data.Common
Imports PRINOFEN.Common.Data

Namespace Data.Generic
Public Class ProviderHelper

    Private Const CMD_TIMEOUT As Integer = 60 'secondi

    Private Shared _Conn As DbConnection
    Private Shared _Trans As DbTransaction
    Private Shared _Factory As DbProviderFactory

    ''' <summary>
    ''' The factory is created lazily from ContextBase.ProviderName on first use and cached until
    ''' ResetFactory clears it. Initialize must therefore run before any connection or command is
    ''' built.
    ''' </summary>
    Private Shared ReadOnly Property Factory As DbProviderFactory
        Get
            If _Factory Is Nothing Then _Factory = DbProviderFactories.GetFactory(ContextBase.ProviderName)
            Return _Factory
        End Get
    End Property

    Friend Shared Sub ResetFactory()
        _Factory = Nothing
    End Sub

#Region "Connessione/disconnessione"

    Public Shared Sub Connect()
        ' A new connection is made only when none exists or the existing one is not Open. A closed
        ' or broken connection is disposed and replaced, using the current connection string.
        If _Conn Is Nothing OrElse _Conn.State <> ConnectionState.Open Then
            If _Conn IsNot Nothing Then _Conn.Dispose()
            _Conn = Factory.CreateConnection()
            _Conn.ConnectionString = ContextBase.ConnectionString
            _Conn.Open()
        End If
    End Sub

    Public Shared Sub Disconnect()
        ' Closes only when StayConnected is off and no session is still open. Session.Close
        ' decrements the count before calling here, so nested sessions keep the connection until
        ' the outermost one closes.
        If (ContextBase.StayConnected = False AndAlso _Conn IsNot Nothing AndAlso Session.SessionCount = 0) Then
            Try
                If _Conn.State = ConnectionState.Open Then _Conn.Close()
            Catch ex As Exception
                Throw
            Finally
                ' Dispose and clearing run in Finally, so the field is reset even when Close
                ' throws, and the next Connect builds a fresh connection.
                _Conn.Dispose()
                _Conn = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike Disconnect, this closes regardless of StayConnected and the session count. It clears
    ''' the transaction reference, but _Conn keeps the disposed object; Connect will replace it
    ''' because its state is no longer Open.
    ''' </summary>
    Public Shared Sub DisconnectAll()
        If _Conn IsNot Nothing Then
            Try
                If _Conn.State = ConnectionState.Open Then _Conn.Close()
            Catch ex As Exception
                Throw
            Finally
                _Conn.Dispose()
                _Trans = Nothing
            End Try
        End If
    End Sub

#End Region

#Region "Esecuzioni con DataReader"

    Public Shared Function ExecuteReader(sql As String) As DbDataReader
        Return ExecuteReader(sql, Nothing)
    End Function

    Public Shared Function ExecuteReader(sql As String, parameters() As DbParameter) As DbDataReader
        Return ExecuteReader(sql, parameters, CMD_TIMEOUT)
    End Function

    ''' <summary>
    ''' The command is bound to the shared connection and, if one is open, the shared transaction. A
    ''' Nothing array means no parameters. The caller owns the returned reader and should dispose
    ''' it.
    ''' </summary>
    Public Shared Function ExecuteReader(sql As String, parameters() As DbParameter, timeout As Integer) As DbDataReader
        Using cmd As DbCommand = Factory.CreateCommand()
            cmd.Connection = _Conn
            cmd.CommandText = sql
            cmd.CommandTimeout = timeout
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            If parameters IsNot Nothing Then
                For Each par As DbParameter In parameters
                    cmd.Parameters.Add(par)
                Next
            End If
            Return cmd.ExecuteReader()
        End Using

    End Function

    ''' <summary>
    ''' Reuses a command built by the caller, for example from CreateCommand or
    ''' GetNewCommandIstance. Its timeout and connection are overwritten, and so is its transaction
    ''' when one is open.
    ''' </summary>
    Public Shared Function ExecuteReader(cmd As DbCommand, timeout As Integer) As DbDataReader
        cmd.CommandTimeout = timeout
        cmd.Connection = _Conn
        If _Trans IsNot Nothing Then cmd.Transaction = _Trans
        Return cmd.ExecuteReader()
    End Function

    Public Shared Function ExecuteReader(cmd As DbCommand) As DbDataReader
        Return ExecuteReader(cmd, CMD_TIMEOUT)
    End Function

#End Region

#Region "Esecuzione con risultato scalare"

    ''' <summary>
    ''' pars must not be Nothing here because it is iterated directly. No timeout is set, so the
    ''' command keeps the provider's default.
    ''' </summary>
    Public Shared Function ExecuteScalarCommand(sql As String, pars() As DbParameter) As Object
        Using cmd As DbCommand = Factory.CreateCommand()
            cmd.Connection = _Conn
            cmd.CommandText = sql
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            For Each par In pars
                cmd.Parameters.Add(par)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function ExecuteScalarCommand(sql As String) As Object
        Using cmd As DbCommand = Factory.CreateCommand()
            cmd.Connection = _Conn
            cmd.CommandText = sql
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            Return cmd.ExecuteScalar()
        End Using
    End Function

#End Region

#Region "Esecuzione con ritorno di un valore numerico rappresentante la riga inserita o modificata"

    ''' <summary>
    ''' Returns the affected-row count from ExecuteNonQuery. A Nothing pars means no parameters.
    ''' </summary>
    Public Shared Function ExecuteCommand(sql As String, pars As DbParameter(), timeout As Integer) As Integer
        Using cmd As DbCommand = Factory.CreateCommand()
            cmd.Connection = _Conn
            cmd.CommandText = sql
            cmd.CommandTimeout = timeout
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            If pars IsNot Nothing Then
                For Each par In pars
                    cmd.Parameters.Add(par)
                Next
            End If
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function ExecuteCommand(sql As String, pars As DbParameter()) As Integer
        Return ExecuteCommand(sql, pars, CMD_TIMEOUT)
    End Function

    Public Shared Function ExecuteCommand(sql As String) As Integer
        Return ExecuteCommand(sql, Nothing)
    End Function

#End Region

#Region "Esecuzione con base DataTable"

    ''' <summary>
    ''' Loads the whole result into a new DataTable through a data adapter, so unlike ExecuteReader
    ''' nothing is left open for the caller once this returns.
    ''' </summary>
    Public Shared Function ExecuteDataTable(sql As String, pars As DbParameter(), timeout As Integer) As DataTable
        Using cmd As DbCommand = Factory.CreateCommand()
            cmd.Connection = _Conn
            cmd.CommandText = sql
            cmd.CommandTimeout = timeout
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            If pars IsNot Nothing Then
                For Each par In pars
                    cmd.Parameters.Add(par)
                Next
            End If

            Dim data As New DataTable()
            Using da As DbDataAdapter = Factory.CreateDataAdapter()
                da.SelectCommand = cmd
                da.Fill(data)
            End Using
            Return data
        End Using
    End Function

#End Region

#Region "Gestione parametri"

    ''' <summary>
    ''' pars is extended in place. The value is normalized per type before binding: for example,
    ''' Nothing for a Varchar becomes an empty string, and a DateTime loses any ticks finer than one
    ''' millisecond.
    ''' </summary>
    Public Shared Sub AddNewPar(ByRef pars As List(Of DbParameter), parName As String, parType As TipoParametro, value As Object)
        Dim p As DbParameter = Factory.CreateParameter()
        p.ParameterName = parName
        p.DbType = TipoParametroToParDbType(parType)
        p.Value = NormalizeParameterValue(value, parType)
        pars.Add(p)
    End Sub

    ''' <summary>
    ''' Char and Varchar map to ANSI types, while Longvarchar maps to the Unicode String type. An
    ''' unmapped enum value throws.
    ''' </summary>
    Private Shared Function TipoParametroToParDbType(parType As TipoParametro) As Global.System.Data.DbType
        Select Case parType
            Case TipoParametro.Char
                Return DbType.AnsiStringFixedLength
            Case TipoParametro.Varchar
                Return DbType.AnsiString
            Case TipoParametro.Longvarchar
                Return DbType.String
            Case TipoParametro.SmallInt
                Return DbType.Int16
            Case TipoParametro.Int
                Return DbType.Int32
            Case TipoParametro.BigInt
                Return DbType.Int64
            Case TipoParametro.Bit
                Return DbType.Boolean
            Case TipoParametro.Currency
                Return DbType.Currency
            Case TipoParametro.Decimal
                Return DbType.Decimal
            Case TipoParametro.Double
                Return DbType.Double
            Case TipoParametro.Real
                Return DbType.Single
            Case TipoParametro.Date
                Return DbType.Date
            Case TipoParametro.DateTime
                Return DbType.DateTime
            Case TipoParametro.Time
                Return DbType.Time
            Case TipoParametro.Blob
                Return DbType.Binary
            Case Else
                Throw New ApplicationException(String.Format("Tipo {0} non supportato.", parType.ToString()))
        End Select
    End Function

    ''' <summary>
    ''' Returns a bare command with no connection, text or transaction. Passing it to
    ''' ExecuteReader(cmd) binds it to the shared connection.
    ''' </summary>
    Public Shared Function GetNewCommandIstance() As DbCommand
        Return Factory.CreateCommand()
    End Function

    ''' <summary>
    ''' Builds a command bound to the current connection and transaction but does not run it. pars
    ''' must not be Nothing, and the caller owns and disposes the command.
    ''' </summary>
    Public Shared Function CreateCommand(sql As String, pars() As DbParameter) As DbCommand
        Dim cmd As DbCommand = Factory.CreateCommand()
        cmd.Connection = _Conn
        cmd.CommandText = sql
        If _Trans IsNot Nothing Then cmd.Transaction = _Trans
        For Each par In pars
            cmd.Parameters.Add(par)
        Next
        Return cmd
    End Function

#End Region

#Region "Utility"

    Public Shared Function GetNextId(tableName As String) As Integer
        Return GetNextId("Id", tableName)
    End Function

    Public Shared Function GetNextId(fieldName As String, tableName As String) As Integer
        Return GetNextId(fieldName, tableName, "")
    End Function

    ''' <summary>
    ''' Returns MAX(field) + 1, so a maximum of 41 gives 42. An empty table, or no rows matching
    ''' condizione, gives 1. The names and the condition are pasted into the SQL text, and the read
    ''' runs inside the current transaction if one is open.
    ''' </summary>
    Public Shared Function GetNextId(fieldName As String, tableName As String, condizione As String) As Integer
        Dim sql As String = "SELECT MAX(" & fieldName & ") FROM " & tableName
        If Not String.IsNullOrWhiteSpace(condizione) Then sql = sql & " WHERE " & condizione
        Dim result As Object = ExecuteScalarCommand(sql)
        If result Is Nothing OrElse IsDBNull(result) Then
            Return 1
        Else
            Return CInt(result) + 1
        End If
    End Function

    Public Shared Function GetNextIdByCondizione(tableName As String, condizione As String) As Integer
        Return GetNextId("Id", tableName, condizione)
    End Function

    ''' <summary>
    ''' Left-pads the next key, so "42" with width 6 and '0' becomes "000042". A key already wider
    ''' than totalWidth is returned unchanged.
    ''' </summary>
    Public Shared Function GetNextKey(fieldName As String, tableName As String, totalWidth As Integer, paddingChar As Char) As String
        Return GetNextKey(fieldName, tableName).PadLeft(totalWidth, paddingChar)
    End Function

    ''' <summary>
    ''' Compares the numeric-looking values client-side as integers, avoiding the text ordering that
    ''' MAX would use on a character column. The values 7, 10 and 9 give "11", and no numeric rows
    ''' give "1".
    ''' </summary>
    Public Shared Function GetNextKey(fieldName As String, tableName As String) As String
        Dim data As DataTable = ExecuteDataTable("SELECT " & fieldName & " FROM " & tableName & " WHERE ISNUMERIC(" & fieldName & ")=1", Nothing, CMD_TIMEOUT)
        Dim result As Object = Nothing
        For Each row As DataRow In data.Rows
            If Not IsDBNull(row(0)) AndAlso (result Is Nothing OrElse CInt(row(0)) > CInt(result)) Then result = row(0)
        Next
        If result Is Nothing OrElse IsDBNull(result) Then
            Return "1"
        Else
            Dim i As Integer = CInt(result) + 1
            Return i.ToString()
        End If
    End Function

    ''' <summary>
    ''' Works like GetNextId on the Cod column but returns text, and the maximum must convert with
    ''' CInt. A maximum of 17 yields "18", and an empty table yields "1".
    ''' </summary>
    Public Shared Function GetNextCod(tableName As String) As String
        Dim result As Object = ExecuteScalarCommand("SELECT MAX(Cod) FROM " & tableName)
        If result Is Nothing OrElse IsDBNull(result) Then
            Return "1"
        Else
            Dim i As Integer = CInt(result) + 1
            Return i.ToString()
        End If
    End Function

    ''' <summary>
    ''' Only PervasiveSql is supported, and building the string is delegated to the ODBC or native
    ''' helper for the chosen provider.
    ''' </summary>
    Public Shared Function BuildConnectionString(dbType As EnDbType, providerType As EnProviderType, versioneDb As String, server As String, nomeDb As String, nomeUtente As String, password As String) As String
        Select Case dbType
            Case EnDbType.PervasiveSql
                Select Case providerType
                    Case EnProviderType.Odbc
                        Return Pervasive.Odbc.ProviderHelper.BuildConnectionString(versioneDb, server, nomeDb, nomeUtente, password)
                    Case EnProviderType.Native
                        If String.Equals(versioneDb, "4") Then
                            'Pervasive.NET incompatibile con sistemi licenza v4: avrebbe prodotto sul client un errore bloccante a dir poco sgradevole
                            Throw New ApplicationException("La connessione nativa è supportata a partire dalla versione PV11.")
                        Else
                            Return Pervasive.Native.ProviderHelper.BuildConnectionString(server, nomeDb, nomeUtente, password)
                        End If
                    Case Else
                        Throw New ApplicationException("Tipo provider non supportato.")
                End Select
            Case Else
                Throw New ApplicationException("Tipo database non supportato.")
        End Select
    End Function

#End Region

#Region "Transazioni"

    ''' <summary>
    ''' A transaction is started only if none is open, so nested OpenWithTransaction calls share the
    ''' first one. An open _Conn is required.
    ''' </summary>
    Public Shared Sub BeginTrans()
        If _Trans Is Nothing Then _Trans = _Conn.BeginTransaction()
    End Sub

    Public Shared Sub CommitTrans()
        ' Commits only when Session has already brought its transaction count down to zero. Inner
        ' closes of nested transactional sessions therefore do nothing here, and the outermost
        ' close commits all the work.
        If Session.TransCount = 0 Then
            Try
                If _Trans IsNot Nothing Then _Trans.Commit()
            Catch ex As Exception
                Throw
            Finally
                ' The transaction is disposed and cleared even when Commit throws, so the next
                ' BeginTrans starts a new one.
                If _Trans IsNot Nothing Then
                    _Trans.Dispose()
                    _Trans = Nothing
                End If
            End Try
        End If
    End Sub

    Public Shared Sub RollbackTrans()
        ' As with CommitTrans, only the outermost close acts. A rollback asked for by an inner
        ' session is not applied while outer sessions remain, and the outermost close decides
        ' between commit and rollback.
        If Session.TransCount = 0 Then
            Try
                If _Trans IsNot Nothing Then _Trans.Rollback()
            Catch ex As Exception
                Throw
            Finally
                If _Trans IsNot Nothing Then
                    _Trans.Dispose()
                    _Trans = Nothing
                End If
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Prepara i parametri prima di entrare nella query su DB (es se nothing convertirlo in stringa)
    ''' </summary>
    Private Shared Function NormalizeParameterValue(parValue As Object, parType As TipoParametro) As Object

        ' Only string and DateTime types are normalized. Every other value, including Nothing,
        ' passes through unchanged.
        Select Case parType
            Case TipoParametro.Char, TipoParametro.Varchar, TipoParametro.Longvarchar
                'su PervasivePsql la stringa nothing va impostata come stringa vuota
                'In alcune situazioni (in casi di testi con 3 caratteri e con alcune stringhe) l'utilizzo dei comandi ADO 
                'ed in particolare dei suoi parametri generava un'errore logico sul server database (errore 3067 e 3045). 
                'Il tipo stringa risultava di lunghezza 0. In questi casi eseguendo la stessa identica query senza passare 
                'dai parametri la query veniva eseguita senza problemi. La differenza stava nel carattere ' della query 
                'composta da parametri che risultava in ''. La soluzione e` stata convertire il nothing come stringa vuota, 
                'con anche il vantaggio di non rischiare incompatibilita` nel passaggio null/''.
                Return ConvertHelper.NothingToBlank(parValue)
            Case TipoParametro.DateTime
                '31/03/2022 Troncamento di eventuali millisecondi. 
                'I millisecondi vengono trattenuti dal driver ma non salvati su PSQL. Facendo una get e successivamente facenedo un update su un campo 
                'data senza aver fatto modifiche, la data estratta viene trattata come diversa per via dei millisecondi e questo fa partire un update che in PSQ 
                'non rileva modifiche 
                Return ConvertHelper.TruncateDateTimeAfterMilliseconds(parValue)
            Case Else
                Return parValue
        End Select
    End Function

    ''' <summary>
    ''' Crea una sequenza di punti interrogativi separati da virgola per generare istruzioni parametriche.
    ''' </summary>
    Public Shared Function BuildQuestionMarksString(parCount As Integer) As String
        ' For example, 3 gives "?,?,?" and 0 gives an empty string, while a negative count makes
        ' Enumerable.Repeat throw.
        Return String.Join(",", Enumerable.Repeat("?", parCount))
    End Function

End Class
End Namespace
