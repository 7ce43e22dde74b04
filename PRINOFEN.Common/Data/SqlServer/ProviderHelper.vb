' Runs SQL Server commands over one shared connection and at most one shared transaction. Session
' counts nested opens so that only the outermost close ends them. Session.Open calls Connect and
' raises a session count; OpenWithTransaction also begins the transaction once and raises a
' transaction count. Every Execute method binds its command to the shared connection and to the
' active transaction, if there is one, so a session must be open first. Close with a CloseMode
' lowers the transaction count and commits or rolls back only at zero, then closes the session;
' the connection is disposed only when the session count reaches zero.
Imports System.Data.SqlClient

Namespace Data.SqlServer

#Region "ProviderHelper"

    Public Class ProviderHelper


#Region "Fields"
        ''' <summary>
        ''' Connessione al DB
        ''' </summary>
        Private Shared _Conn As SqlConnection

        ''' <summary>
        ''' Transazione attiva
        ''' </summary>
        Private Shared _Trans As SqlTransaction

        ''' <summary>
        ''' Command timeout in seconds, used by the overloads that take no timeout;
        ''' ExecuteScalarCommand does not set it.
        ''' </summary>
        Private Const CMD_TIMEOUT As Integer = 60
#End Region

#Region "Connection to DB"


        ''' <summary>
        ''' Open a conection
        ''' </summary>
        Public Shared Sub Connect()

            ' Need to open connection
            If _Conn Is Nothing OrElse _Conn.State <> ConnectionState.Open Then
                ' A connection that exists but is not open is disposed and replaced; an already
                ' open one is reused, so nested sessions share it.
                If _Conn IsNot Nothing Then _Conn.Dispose()
                _Conn = New SqlConnection(ContextBase.ConnectionString)
                _Conn.Open()
            End If

        End Sub

        Public Shared Sub Disconnect()
            If _Conn IsNot Nothing Then
                ' Session.Close lowers the count before calling here; with two nested opens, the
                ' first close leaves the count at 1 and the connection stays open.
                If Session.SessionCount = 0 Then
                    Try
                        If _Conn.State = ConnectionState.Open Then
                            _Conn.Close()
                        End If

                    Catch ex As Exception
                        Throw
                    Finally
                        ' Runs even when Close throws, so the next Connect always builds a fresh
                        ' connection.
                        _Conn.Dispose()
                        _Conn = Nothing
                    End Try
                End If

            End If
        End Sub

#End Region

#Region "Execute Reader"

        Public Shared Function ExecuteReader(ByVal sql As String) As SqlDataReader
            ' An empty array, so the parameter loop adds nothing.
            Return (ExecuteReader(sql, New SqlParameter() {}))
        End Function

        Public Shared Function ExecuteReader(ByVal sql As String, ByVal parameters() As SqlParameter) As SqlDataReader
            Return (ExecuteReader(sql, parameters, CMD_TIMEOUT))
        End Function

        Public Shared Function ExecuteReader(ByVal sql As String, ByVal parameters() As SqlParameter, ByVal timeout As Integer) As SqlDataReader

            Using cmd As New SqlCommand(sql, _Conn)
                cmd.CommandTimeout = timeout
                If _Trans IsNot Nothing Then cmd.Transaction = _Trans
                For Each par As SqlParameter In parameters
                    ' A SqlParameter can belong to only one command's collection, so the same
                    ' parameter objects cannot be passed to another command.
                    cmd.Parameters.Add(par)
                Next
                ' Per essere sicuri della chiusura della connessione e della sua liberazione usare solo using
                ' e non il try/finally ridondante
                Return cmd.ExecuteReader()
            End Using

        End Function

        ''' <summary>
        ''' A command built by the caller has its connection and transaction replaced by the shared
        ''' ones.
        ''' </summary>
        Public Shared Function ExecuteReader(ByVal cmd As SqlCommand, ByVal timeout As Integer) As SqlDataReader
            cmd.CommandTimeout = timeout
            cmd.Connection = _Conn
            If _Trans IsNot Nothing Then cmd.Transaction = _Trans
            Return cmd.ExecuteReader()
        End Function

        Public Shared Function ExecuteReader(ByVal cmd As SqlCommand) As SqlDataReader
            Return ExecuteReader(cmd, CMD_TIMEOUT)
        End Function

#End Region

#Region "Execure Scalar"

        ''' <summary>
        ''' The command's default timeout applies here, not CMD_TIMEOUT; the result is the first
        ''' column of the first row, or Nothing when there are no rows.
        ''' </summary>
        Public Shared Function ExecuteScalarCommand(ByVal sql As String, ByVal pars() As SqlParameter) As Object
            Using cmd As New SqlCommand(sql, _Conn)
                If Not _Trans Is Nothing Then cmd.Transaction = _Trans
                For Each par As SqlParameter In pars
                    cmd.Parameters.Add(par)
                Next
                Return cmd.ExecuteScalar
            End Using
        End Function
        Public Shared Function ExecuteScalarCommand(ByVal sql As String) As Object
            Using cmd As New SqlCommand(sql, _Conn)
                If Not _Trans Is Nothing Then cmd.Transaction = _Trans
                Return cmd.ExecuteScalar
            End Using
        End Function

#End Region

#Region "ExecuteCommand"

        ''' <summary>
        ''' Execute a command
        ''' </summary>
        ''' <param name="sql">Sql statement</param>
        ''' <param name="pars">Lista di parametri da associare allo statement</param>
        ''' <param name="timeout">Timeout</param>
        ''' <returns>Numero di record interessati dal comando</returns>
        Public Shared Function ExecuteCommand(ByVal sql As String, ByVal pars() As SqlParameter, ByVal timeout As Integer) As Integer

            ' Bound to the shared connection, so Connect must have run first.
            Using cmd As New SqlCommand(sql, _Conn)

                cmd.CommandTimeout = timeout
                If _Trans IsNot Nothing Then cmd.Transaction = _Trans

                Dim Par As SqlParameter
                For Each Par In pars
                    cmd.Parameters.Add(Par)
                Next

                ' Per essere sicuri della chiusura della connessione e della sua liberazione usare solo using
                ' e non il try/finally ridondante
                Return cmd.ExecuteNonQuery()
            End Using

        End Function

        Public Shared Function ExecuteCommand(ByVal sql As String, ByVal pars() As SqlParameter) As Integer

            Return ExecuteCommand(sql, pars, CMD_TIMEOUT)

        End Function

        Public Shared Function ExecuteCommand(ByVal sql As String) As Integer

            ' With no parameters, the statement runs as given with the default timeout.
            Return ExecuteCommand(sql, New SqlParameter() {})

        End Function

#End Region

#Region "Parameters"

        ''' <summary>
        ''' The type is set explicitly; to send SQL NULL, pass DBNull.Value, because a Nothing value
        ''' means the parameter is not supplied.
        ''' </summary>
        Public Shared Sub AddNewPar(ByRef pars As List(Of SqlParameter), ByVal parName As String, ByVal parType As SqlDbType, ByVal value As Object)
            Dim NewPar As New SqlParameter(parName, parType)
            NewPar.Value = value
            pars.Add(NewPar)
        End Sub

#End Region

#Region "Transaction"

        ''' <summary>
        ''' Begin transaction
        ''' </summary>
        Public Shared Sub BeginTrans()

            ' A transaction is started only if none is active, so nested transactional sessions
            ' share the outermost one; the connection must already be open.
            If _Trans Is Nothing Then _Trans = _Conn.BeginTransaction()

        End Sub

        ''' <summary>
        ''' Commit a transaction
        ''' </summary>
        Public Shared Sub CommitTrans()
            ' vengono gestite le nested transaction, ma il commit è effettuato unicamente dalla princiale
            If Session.TransCount = 0 Then
                Try
                    ' Session.Close(mode) lowers TransCount before calling here; with two nested
                    ' transactional sessions, the first Close(Commit) leaves the count at 1 and
                    ' does nothing, and the second reaches 0 and commits.
                    If _Trans IsNot Nothing Then _Trans.Commit()

                Catch ex As Exception
                    Throw
                Finally
                    ' Runs even when Commit throws, so the next BeginTrans starts a new
                    ' transaction.
                    If _Trans IsNot Nothing Then
                        _Trans.Dispose()
                        _Trans = Nothing
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Esegue rollback della transazione aperta..
        ''' </summary>
        Public Shared Sub RollbackTrans()
            ' Vengono gestite tutte le nested transaction, ma il rollback è effettuato unicamente dalla princiale
            If Session.TransCount = 0 Then
                Try
                    ' An inner Close(Rollback) does nothing on its own; if the outermost session
                    ' then closes with Commit, all the work is committed.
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

    End Class

#End Region

#Region "Session"

    ''' <summary>
    ''' Keeps nesting counts for sessions and transactions over ProviderHelper's shared connection;
    ''' opens and closes must pair up.
    ''' </summary>
    Public Class Session

#Region "Fields"

        Private Shared _SessionCount As Integer
        Private Shared _TransCount As Integer

#End Region

#Region "Session Management"
        Public Shared Sub Open()
            ' Connect runs before the count rises, so a failed open leaves the count unchanged.
            ProviderHelper.Connect()
            _SessionCount += 1
        End Sub

        Public Shared Sub OpenWithTransaction()
            Open()
            Try
                OpenTransaction()
            Catch
                ' If the transaction cannot begin, the session just opened is closed again to keep
                ' the count balanced before rethrowing.
                Close()
                Throw
            End Try
        End Sub
#End Region

#Region "Transaction Management"

        Private Shared Sub OpenTransaction()
            ProviderHelper.BeginTrans()
            ' Rises on every call, even though BeginTrans creates a transaction only on the first.
            _TransCount += 1
        End Sub

        Public Shared Sub Close()
            _SessionCount -= 1
            ' Clamped so that extra Close calls cannot drive the count below zero.
            If _SessionCount < 0 Then _SessionCount = 0
            ProviderHelper.Disconnect()
        End Sub

        ''' <summary>
        ''' Use this overload for sessions opened with OpenWithTransaction; it ends both the
        ''' transaction count and the session count.
        ''' </summary>
        Public Shared Sub Close(ByVal transactionEndMode As CloseMode)
            _TransCount -= 1
            If _TransCount < 0 Then _TransCount = 0
            Try
                Select Case transactionEndMode
                    Case CloseMode.Commit
                        ProviderHelper.CommitTrans()
                    Case CloseMode.Rollback
                        ProviderHelper.RollbackTrans()
                End Select
            Finally
                ' Runs even if commit or rollback throws, so the session count still goes down.
                Close()
            End Try
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Read by ProviderHelper.Disconnect to decide whether to release the connection.
        ''' </summary>
        Friend Shared ReadOnly Property SessionCount() As Integer
            Get
                Return _SessionCount
            End Get
        End Property

        ''' <summary>
        ''' Read by CommitTrans and RollbackTrans; only zero lets them act.
        ''' </summary>
        Friend Shared ReadOnly Property TransCount() As Integer
            Get
                Return _TransCount
            End Get
        End Property

#End Region

#Region "CloseMode enum"

        Public Enum CloseMode
            Commit = 0
            Rollback = 1
        End Enum

#End Region

    End Class
#End Region
End Namespace
