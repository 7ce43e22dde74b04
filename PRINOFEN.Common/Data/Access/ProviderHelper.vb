Imports System.Data.OleDb

Namespace Data.Access
''' <summary>
''' All state here is Shared. Every caller in the process uses one connection and at most one
''' transaction. Connect must run before any command method, because every command is bound to
''' _Conn.
''' </summary>
Public Class ProviderHelper

#Region "Costanti"

	''' <summary>
	''' Timeout del comando SQL (60 secondi).
	''' </summary>
	''' <remarks></remarks>
	Private Const CMD_TIMEOUT As Integer = 60
#End Region

#Region "Variabili private"
	''' <summary>
	''' Connessione al database.
	''' </summary>
	''' <remarks></remarks>
	Private Shared _Conn As OleDbConnection

	''' <summary>
	''' Transazione sul database.
	''' </summary>
	''' <remarks></remarks>
	Private Shared _Trans As OleDbTransaction
#End Region

#Region "Metodi di connessione"

	''' <summary>
	''' <para>Costruisce una stringa di connessione a partire dal percorso
	''' completo del database. La stringa viene costruita mediante il provider
	''' "Microsoft.Jet.OLEDB.4.0".</para>
	''' <para>In fase di connessione si utilizza quindi il metodo Connect della
	''' classe ProviderHelper, ad esempio:</para>
	''' <code>ContextBase.Initialize(ProviderHelper.BuildConnectionString("c:\percorso\DataBase.mdb"))
	''' ProviderHelper.Connect
	''' </code>
	''' <para>Analogamente, per chiudere la connessione al database:</para>
	''' <code>ProviderHelper.Disconnect</code>
	''' </summary>
	''' <param name="percorsoCompletoFileMdb">Percorso completo del database 
	''' Access (file con estensione *.mdb).</param>
	''' <returns></returns>
	Public Shared Function BuildConnectionString(ByVal percorsoCompletoFileMdb As String) As String
		' The path is wrapped in double quotes so spaces or semicolons stay inside Data Source.
		' For example, c:\percorso\DataBase.mdb gives Provider=Microsoft.Jet.OLEDB.4.0;Data
		' Source="c:\percorso\DataBase.mdb". The Jet 4.0 provider exists only for 32-bit
		' processes.
		Return String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""{0}""", percorsoCompletoFileMdb)
	End Function

    ''' <summary>
    ''' Apre una connessione verso il database attualmente in uso.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Connect()
        ' An open connection is reused. In any other state, a new connection is built from the
        ' current ContextBase.ConnectionString.
        If ((_Conn Is Nothing) OrElse (_Conn.State <> ConnectionState.Open)) Then
            If (_Conn IsNot Nothing) Then _Conn.Dispose()
            _Conn = New OleDbConnection(ContextBase.ConnectionString)
            _Conn.Open()
        End If
    End Sub

    ''' <summary>
    ''' Chiude la connessione verso il database attualmente in uso.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Disconnect()
        ' The connection is kept while any session is still counted, so nested sessions share it
        ' until the last Close. Session.Close decrements the count before calling this.
        If (_Conn IsNot Nothing AndAlso Session.SessionCount = 0) Then
            Try
                If (_Conn.State = ConnectionState.Open) Then
                    _Conn.Close()
                End If
            Catch ex As Exception
                ' The original exception propagates, while Finally still disposes _Conn and sets
                ' it to Nothing. The next Connect therefore always builds a new connection.
                Throw
            Finally
                _Conn.Dispose()
                _Conn = Nothing
            End Try
        End If
    End Sub
#End Region

#Region "Esecuzione di comandi"

    ''' <summary>
    ''' Esegue la query passata come parametro e restituisce un reader con le informazioni contenute.
    ''' </summary>
    ''' <param name="sql">Query da eseguire.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteReader(sql As String) As OleDbDataReader
        ' An empty array is passed instead of Nothing because the parameter loop would throw on
        ' Nothing.
        Return ExecuteReader(sql, New OleDbParameter() {})
    End Function

    ''' <summary>
    ''' Esegue la query passata come parametro e restituisce un reader con le informazioni contenute.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <param name="sql">Query da eseguire.</param>
    ''' <param name="parameters">Eventuali parametri da passare.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteReader(sql As String, parameters As OleDbParameter()) As OleDbDataReader
        Return ExecuteReader(sql, parameters, CMD_TIMEOUT)
    End Function

    ''' <summary>
    ''' Esegue la query passata come parametro e restituisce un reader con le informazioni contenute.
    ''' </summary>
    ''' <param name="sql">Query da eseguire.</param>
    ''' <param name="parameters">Eventuali parametri da passare.</param>
    ''' <param name="timeout">Tempo massimo di esecuzione. Trascorso questo tempo, se l'esecuzione della query non è conclusa, viene cancellata.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteReader(sql As String, parameters As OleDbParameter(), timeout As Integer) As OleDbDataReader
        ' Using disposes only the command. The returned reader stays open and keeps the shared
        ' connection busy until the caller closes it.
        Using cmd As OleDbCommand = New OleDbCommand(sql, _Conn)
            cmd.CommandTimeout = timeout
            ' A command on a connection with a pending OLE DB transaction must carry that
            ' transaction, or execution throws.
            If (Not _Trans Is Nothing) Then
                cmd.Transaction = _Trans
            End If
            ' OLE DB binds parameters by position to the ? placeholders, not by name, so the array
            ' order must match the SQL.
            For Each p As OleDbParameter In parameters
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteReader()
        End Using
    End Function

    ''' <summary>
    ''' Esegue il comando SQL passato come parametro e restituisce il risultato.
    ''' </summary>
    ''' <param name="cmd">Comando SQL.</param>
    ''' <param name="timeout">Tempo massimo di attesa.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteReader(cmd As OleDbCommand, timeout As Integer) As OleDbDataReader
        ' The caller's command has its Connection, timeout and, if a transaction is open,
        ' Transaction overwritten. It is not disposed here, so the caller still owns it.
        cmd.CommandTimeout = timeout
        cmd.Connection = _Conn
        If (Not _Trans Is Nothing) Then
            cmd.Transaction = _Trans
        End If
        Return cmd.ExecuteReader
    End Function

    ''' <summary>
    ''' Esegue il comando SQL passato come parametro e restituisce il risultato.
    ''' </summary>
    ''' <param name="cmd">Comando SQL.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteReader(cmd As OleDbCommand) As OleDbDataReader
        Return ExecuteReader(cmd, CMD_TIMEOUT)
    End Function

    ''' <summary>
    ''' Esegue il comando passato in input e restituisce il risultato.
    ''' </summary>
    ''' <param name="sql">comando da eseguire.</param>
    ''' <param name="pars">eventuali parametri passati al comando.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteScalarCommand(sql As String, pars As OleDbParameter()) As Object
        ' This returns the first column of the first row. It returns Nothing when there are no
        ' rows and DBNull.Value when that cell is null.
        Using cmd As OleDbCommand = New OleDbCommand(sql, _Conn)
            If (Not _Trans Is Nothing) Then
                cmd.Transaction = _Trans
            End If
            For Each p As OleDbParameter In pars
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Esegue il comando passato in input e restituisce il risultato.
    ''' </summary>
    ''' <param name="sql">comando da eseguire.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteScalarCommand(sql As String) As Object
        Using cmd As OleDbCommand = New OleDbCommand(sql, _Conn)
            If (Not _Trans Is Nothing) Then
                cmd.Transaction = _Trans
            End If
            Return cmd.ExecuteScalar()
        End Using
    End Function


    ''' <summary>
    ''' Esegue un comando SQL agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <param name="sql">Comando da eseguire.</param>
    ''' <param name="pars">Eventuali parametri.</param>
    ''' <param name="timeout">Tempo massimo di esecuzione (espresso in secondi).</param>
    ''' <remarks></remarks>
    Public Shared Function ExecuteCommand(sql As String, pars As OleDbParameter(), timeout As Integer) As Integer
        ' This returns the number of affected rows from ExecuteNonQuery, or -1 for statements that
        ' affect no rows.
        Using cmd As OleDbCommand = New OleDbCommand(sql, _Conn)
            cmd.CommandTimeout = timeout
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            For Each p As OleDbParameter In pars
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Esegue un comando SQL agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <param name="OleDb">Comando da eseguire.</param>
    ''' <param name="pars">Eventuali parametri.</param>
    ''' <remarks></remarks>
    Public Shared Function ExecuteCommand(OleDb As String, pars As OleDbParameter()) As Integer
        Return ExecuteCommand(OleDb, pars, CMD_TIMEOUT)
    End Function

    ''' <summary>
    ''' Esegue un comando SQL agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <param name="OleDb">Comando da eseguire.</param>
    ''' <remarks></remarks>
    Public Shared Function ExecuteCommand(OleDb As String) As Integer
        ' An empty array keeps the parameter loop from receiving Nothing.
        Return ExecuteCommand(OleDb, New OleDbParameter() {})
    End Function

#End Region

#Region "Gestione dei parametri"
	Public Shared Sub AddNewPar(ByRef pars As List(Of OleDbParameter), ByVal parName As String, ByVal parType As SqlDbType, ByVal value As Object)
		Dim p As New OleDbParameter()
		p.ParameterName = parName
		p.DbType = New Global.System.Data.SqlClient.SqlParameter(parName, parType).DbType
		p.Value = If(value, DBNull.Value)
		' Parameters are appended in call order, which is the order OLE DB binds them.
		pars.Add(p)
	End Sub
#End Region

#Region "Gestione delle transazioni"

    ''' <summary>
    ''' Inizia una transazione agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub BeginTrans()
        ' At most one transaction exists. While one is open, later calls reuse it, so nested
        ' OpenWithTransaction calls join the outer transaction. _Conn must already be open.
        If ((_Trans Is Nothing)) Then
            _Trans = _Conn.BeginTransaction
        End If
    End Sub

    ''' <summary>
    ''' Effettua il commit della transazione agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CommitTrans()
        ' Only the outermost close commits. Inner Close(Commit) calls only lower
        ' Session.TransCount and leave the work pending.
        If (Session.TransCount = 0) Then
            Try
                If (_Trans IsNot Nothing) Then _Trans.Commit()
            Catch ex As Exception
                Throw
            Finally
                ' Finally clears the transaction even when Commit throws, so the next BeginTrans
                ' starts a fresh one.
                If (_Trans IsNot Nothing) Then
                    _Trans.Dispose()
                    _Trans = Nothing
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Effettua il rollback della transazione agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RollbackTrans()
        ' The same counter rule applies here. An inner rollback undoes nothing by itself, and the
        ' outermost Close decides with its own mode.
        If (Session.TransCount = 0) Then
            Try
                If (_Trans IsNot Nothing) Then _Trans.Rollback()
            Catch ex As Exception
                Throw
            Finally
                If (_Trans IsNot Nothing) Then
                    _Trans.Dispose()
                    _Trans = Nothing
                End If
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
