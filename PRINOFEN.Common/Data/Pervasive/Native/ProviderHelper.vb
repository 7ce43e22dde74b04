' Keeps one shared Pervasive PSQL connection and at most one shared transaction for the whole
' process, and runs SQL against them. Session opens and closes the connection through Connect and
' Disconnect and drives BeginTrans, CommitTrans and RollbackTrans, using its counters so that only
' the outermost close really disconnects, commits or rolls back. Every command built here is bound
' to the shared connection and, when one exists, enlisted in the shared transaction, so Connect
' must have run first. The remaining helpers convert between the database's text encodings (S/N
' flags, day-count dates, -1 for missing integers) and .NET values, or compute next ids from MAX.
Imports Pervasive.Data.SqlClient

Namespace Data.Pervasive.Native

    Public Class ProviderHelper

#Region "Fields"

        ''' <summary>
        ''' Shared by every caller in the process. It is replaced only by Connect and set to Nothing
        ''' only by Disconnect.
        ''' </summary>
        Private Shared _Conn As PsqlConnection
        ''' <summary>
        ''' Set by BeginTrans and cleared by CommitTrans, RollbackTrans or DisconnectAll. While it
        ''' is set, every command created here is enlisted in it.
        ''' </summary>
        Private Shared _Trans As PsqlTransaction

#End Region

#Region "Const And Enums"

        ''' <summary>
        ''' Text stored for a missing date. DateToString writes it for Nothing, and StringToDate
        ''' maps it back to Nothing.
        ''' </summary>
        Public Const NULL_DATE As String = "032767"

        Public Const MAX_SQL_COMMAND_LENGTH As Integer = 524288

        ''' <summary>
        ''' Assigned to CommandTimeout by the overloads that take no timeout. ExecuteScalarCommand
        ''' and CreateCommand never set CommandTimeout, so their commands keep the provider's
        ''' default.
        ''' </summary>
        Private Const CMD_TIMEOUT As Integer = 60

#End Region

#Region "Methods"

        ''' <summary>
        ''' Reuses the shared connection while it is open. A missing or non-open one is disposed and
        ''' replaced by a new connection built from ContextBase.ConnectionString, after which
        ''' SetDbVersion records the server type. The type is therefore detected only when a fresh
        ''' connection is opened.
        ''' </summary>
        Public Shared Sub Connect()
            If _Conn Is Nothing OrElse _Conn.State <> System.Data.ConnectionState.Open Then
                If _Conn IsNot Nothing Then _Conn.Dispose()
                _Conn = New PsqlConnection(ContextBase.ConnectionString)
                _Conn.Open()
                SetDbVersion(_Conn)
            End If
        End Sub

        ''' <summary>
        ''' Session.Close decrements its counter before calling this, so the connection is closed
        ''' only when the last open session ends. While sessions are still counted, the call does
        ''' nothing.
        ''' </summary>
        Public Shared Sub Disconnect()
            If Not _Conn Is Nothing Then
                If Session.SessionCount = 0 Then
                    Try
                        If _Conn.State = System.Data.ConnectionState.Open Then
                            _Conn.Close()
                        End If
                    Catch ex As Exception
                        Throw
                    Finally
                        ' Runs even when Close throws, so the field is always cleared and the next
                        ' Connect builds a fresh connection.
                        _Conn.Dispose()
                        _Conn = Nothing
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes the major number before the first dot of ServerVersion. "4.x" maps to PV7, any
        ''' other number (for example "10.30", giving 10) maps to PV10, and a version with no dot or
        ''' a non-numeric major maps to None. The result is always pushed to ContextBase,
        ''' overwriting any earlier value.
        ''' </summary>
        Private Shared Sub SetDbVersion(ByVal conn As PsqlConnection)
            Dim tipoDb As ContextBase.EnTipoDB = ContextBase.EnTipoDB.None
            Dim dbVersion As String = conn.ServerVersion
            If dbVersion.Contains(".") Then
                dbVersion = dbVersion.Substring(0, dbVersion.IndexOf("."))

                If IsNumeric(dbVersion) Then
                    If CInt(dbVersion) = 4 Then
                        tipoDb = ContextBase.EnTipoDB.PV7
                    Else
                        tipoDb = ContextBase.EnTipoDB.PV10
                    End If
                End If
            End If
            ContextBase.SetTipoDB(tipoDb)
        End Sub

        ''' <summary>
        ''' Unlike Disconnect, ignores Session's counters and drops the transaction reference
        ''' without committing or rolling it back. _Conn is disposed but not set to Nothing here.
        ''' </summary>
        Public Shared Sub DisconnectAll()
            If Not _Conn Is Nothing Then
                Try
                    If _Conn.State = System.Data.ConnectionState.Open Then
                        _Conn.Close()
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    _Conn.Dispose()
                    _Trans = Nothing
                End Try
            End If
        End Sub

        Public Shared Function ExecuteReader(ByVal sql As String) As PsqlDataReader
            Return ExecuteReader(sql, New PsqlParameter() {})
        End Function

        Public Shared Function ExecuteReader(ByVal sql As String, ByVal parameters() As PsqlParameter) As PsqlDataReader
            Return ExecuteReader(sql, parameters, CMD_TIMEOUT)
        End Function

        ''' <summary>
        ''' Only the command is disposed at the end of the Using block. The returned reader stays
        ''' open on the shared connection, and the caller must close it. Parameters are added
        ''' exactly as given, with no value normalization; AddNewPar is the helper that normalizes.
        ''' </summary>
        Public Shared Function ExecuteReader(ByVal sql As String, ByVal parameters() As PsqlParameter, ByVal timeout As Integer) As PsqlDataReader
            Dim reader As PsqlDataReader
            Using c As New PsqlCommand(sql, _Conn)
                c.CommandTimeout = timeout
                If Not _Trans Is Nothing Then
                    c.Transaction = _Trans
                End If
                For Each p As PsqlParameter In parameters
                    c.Parameters.Add(p)
                Next
                reader = c.ExecuteReader()
            End Using
            Return reader
        End Function

        ''' <summary>
        ''' Rebinds a caller-built command to the shared connection, and to the shared transaction
        ''' when one exists, overriding what it had. Disposing the command is left to the caller.
        ''' </summary>
        Public Shared Function ExecuteReader(ByVal cmd As PsqlCommand, ByVal timeout As Integer) As PsqlDataReader
            cmd.CommandTimeout = timeout
            cmd.Connection = _Conn
            If Not _Trans Is Nothing Then
                cmd.Transaction = _Trans
            End If
            Return cmd.ExecuteReader()
        End Function

        Public Shared Function ExecuteReader(ByVal cmd As PsqlCommand) As PsqlDataReader
            Return ExecuteReader(cmd, CMD_TIMEOUT)
        End Function

        ''' <summary>
        ''' Returns the provider's first column of the first row unchanged, so callers must handle
        ''' both Nothing and DBNull, as GetNextId does.
        ''' </summary>
        Public Shared Function ExecuteScalarCommand(ByVal sql As String, ByVal pars() As PsqlParameter) As Object
            Dim ret As Object
            Using c As New PsqlCommand(sql, _Conn)
                If Not _Trans Is Nothing Then
                    c.Transaction = _Trans
                End If
                For Each p As PsqlParameter In pars
                    c.Parameters.Add(p)
                Next
                ret = c.ExecuteScalar()
            End Using
            Return ret
        End Function

        Public Shared Function ExecuteScalarCommand(ByVal sql As String) As Object
            Dim ret As Object
            Using c As New PsqlCommand(sql, _Conn)
                If Not _Trans Is Nothing Then
                    c.Transaction = _Trans
                End If
                ret = c.ExecuteScalar()
            End Using
            Return ret
        End Function

        ''' <summary>
        ''' Returns ExecuteNonQuery's affected-row count. The two shorter overloads below fall back
        ''' to CMD_TIMEOUT and to no parameters.
        ''' </summary>
        Public Shared Function ExecuteCommand(ByVal sql As String, ByVal pars() As PsqlParameter, ByVal timeout As Integer) As Integer
            Dim ret As Integer
            Using c As New PsqlCommand(sql, _Conn)
                c.CommandTimeout = timeout
                If Not _Trans Is Nothing Then
                    c.Transaction = _Trans
                End If
                For Each p As PsqlParameter In pars
                    c.Parameters.Add(p)
                Next
                ret = c.ExecuteNonQuery()
            End Using
            Return ret
        End Function

        Public Shared Function ExecuteCommand(ByVal sql As String, ByVal pars() As PsqlParameter) As Integer
            Return ExecuteCommand(sql, pars, CMD_TIMEOUT)
        End Function

        Public Shared Function ExecuteCommand(ByVal sql As String) As Integer
            Return ExecuteCommand(sql, New PsqlParameter() {})
        End Function

        ''' <summary>
        ''' The caller owns the command. It takes the transaction current at creation time, so a
        ''' command created before BeginTrans stays outside the transaction unless it is later
        ''' passed through ExecuteReader(cmd).
        ''' </summary>
        Public Shared Function CreateCommand(ByVal sql As String) As PsqlCommand
            Dim c As New PsqlCommand(sql, _Conn)
            If Not _Trans Is Nothing Then
                c.Transaction = _Trans
            End If
            Return c
        End Function

        Public Shared Function CreateCommand(ByVal sql As String, ByVal pars() As PsqlParameter) As PsqlCommand
            Dim c As New PsqlCommand(sql, _Conn)
            If Not _Trans Is Nothing Then
                c.Transaction = _Trans
            End If
            For Each p As PsqlParameter In pars
                c.Parameters.Add(p)
            Next
            Return c
        End Function

        ''' <summary>
        ''' Builds a typed parameter and normalizes its value. DateTime values go through
        ''' ConvertHelper.TruncateDateTimeAfterMilliseconds, Char and VarChar values through
        ''' ConvertHelper.NothingToBlank, and other types pass unchanged. The list is passed ByRef
        ''' but is only appended to.
        ''' </summary>
        Public Shared Sub AddNewPar(ByRef pars As List(Of PsqlParameter), ByVal parName As String, ByVal parType As PsqlDbType, ByVal value As Object)
            Dim p As New PsqlParameter(parName, parType)
            p.Value = NormalizeParameterValue(value, parType)
            pars.Add(p)
        End Sub

        Public Shared Function GetNextId(ByVal tableName As String) As Integer
            Return GetNextId("Id", tableName)
        End Function

        Public Shared Function GetNextId(ByVal fieldName As String, ByVal tableName As String) As Integer
            Return GetNextId(fieldName, tableName, "")
        End Function

        ''' <summary>
        ''' Reads MAX of the field, optionally filtered by condizione appended verbatim after WHERE,
        ''' and adds one. No rows (DBNull) or no result gives 1; for example, a maximum of 41
        ''' returns 42. Field, table and condition are spliced into the SQL text, so each must
        ''' already be valid SQL.
        ''' </summary>
        Public Shared Function GetNextId(ByVal fieldName As String, ByVal tableName As String, ByVal condizione As String) As Integer
            Dim ret As Integer
            Dim esito As Object

            Dim sql As String = "SELECT MAX(" & fieldName & ") FROM " & tableName
            If Not String.IsNullOrWhiteSpace(condizione) Then
                sql = sql & " WHERE " & condizione
            End If

            esito = ExecuteScalarCommand(sql)

            If esito Is Nothing Then
                ret = 1
            Else
                If IsDBNull(esito) Then
                    ret = 1
                Else
                    ret = CInt(esito) + 1
                End If
            End If
            Return ret
        End Function

        Public Shared Function GetNextIdByCondizione(ByVal tableName As String, ByVal condizione As String) As Integer
            Return GetNextId("Id", tableName, condizione)
        End Function

        Public Shared Function GetNextKey(ByVal fieldName As String, ByVal tableName As String) As String
            Dim ret As String
            Dim esito As Object

            ' Only rows whose field is numeric take part, and the maximum is taken after
            ' conversion to integer. Keys "7", "12" and "A3" therefore give "13" rather than a
            ' text maximum. A table with no numeric keys gives "1".
            esito = ExecuteScalarCommand("SELECT MAX(CONVERT(" & fieldName & ", SQL_INTEGER)) FROM " & tableName & " WHERE ISNUMERIC(" & fieldName & ")=1")

            If esito Is Nothing Then
                ret = "1"
            Else
                If IsDBNull(esito) Then
                    ret = "1"
                Else
                    ret = (CInt(esito) + 1).ToString
                End If
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Same pattern on the Cod column: CInt of the maximum plus one, returned as text, or "1"
        ''' when there are no rows. CInt throws if the maximum cannot be converted.
        ''' </summary>
        Public Shared Function GetNextCod(ByVal tableName As String) As String
            Dim ret As String
            Dim esito As Object
            esito = ExecuteScalarCommand("SELECT MAX(Cod) FROM " & tableName)
            If esito Is Nothing Then
                ret = "1"
            Else
                If IsDBNull(esito) Then
                    ret = "1"
                Else
                    ret = (CInt(esito) + 1).ToString
                End If
            End If
            Return ret
        End Function

        ''' <summary>
        ''' DbNullToBlank and DbNullToZero replace only DBNull. Any other value, Nothing included,
        ''' is returned unchanged.
        ''' </summary>
        Public Shared Function DbNullToBlank(ByVal input As Object) As Object
            If IsDBNull(input) Then
                Return ""
            Else
                Return input
            End If
        End Function

        Public Shared Function DbNullToZero(ByVal input As Object) As Object
            If IsDBNull(input) Then
                Return 0
            Else
                Return input
            End If
        End Function

        ''' <summary>
        ''' Only "S" or "s" is true. Any other text, including "", is false, and Nothing raises
        ''' NullReferenceException from ToUpper. BoolToString writes the matching "S" or "N".
        ''' </summary>
        Public Shared Function StringToBool(ByVal s As String) As Boolean
            If s.ToUpper = "S" Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function BoolToString(ByVal b As Boolean) As String
            If b = True Then
                Return "S"
            Else
                Return "N"
            End If
        End Function

        ''' <summary>
        ''' Requires Connect to have opened _Conn. A call while a transaction already exists reuses
        ''' it, so there is never more than one shared transaction.
        ''' </summary>
        Public Shared Sub BeginTrans()
            If _Trans Is Nothing Then
                _Trans = _Conn.BeginTransaction()
            End If
        End Sub

        ''' <summary>
        ''' Session.Close(mode) decrements its counter before calling this, so only the outermost
        ''' close commits. Inner levels do nothing, and the transaction stays open.
        ''' </summary>
        Public Shared Sub CommitTrans()
            If Session.TransCount = 0 Then
                Try
                    If Not _Trans Is Nothing Then
                        _Trans.Commit()
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    ' Runs even when Commit throws, so the next BeginTrans starts a new
                    ' transaction instead of reusing the failed one.
                    If Not _Trans Is Nothing Then
                        _Trans.Dispose()
                        _Trans = Nothing
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same counter rule as CommitTrans. A rollback requested by an inner level does nothing
        ''' here; the outermost close decides whether everything is committed or rolled back.
        ''' </summary>
        Public Shared Sub RollbackTrans()
            If Session.TransCount = 0 Then
                Try
                    If Not _Trans Is Nothing Then
                        _Trans.Rollback()
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    If Not _Trans Is Nothing Then
                        _Trans.Dispose()
                        _Trans = Nothing
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' ora is "HHmm": data "100005" with ora "1430" gives the decoded date at 14:30:00. Any
        ''' other length keeps midnight. With a valid date, an ora of Nothing throws at ora.Length.
        ''' </summary>
        Public Shared Function StringToDateTime(ByVal data As String, ByVal ora As String) As Nullable(Of DateTime)
            Dim ret As Nullable(Of DateTime) = StringToDate(data)
            If ret.HasValue AndAlso ora.Length = 4 Then
                ret = New DateTime(ret.Value.Year, ret.Value.Month, ret.Value.Day, CInt(ora.Substring(0, 2)), CInt(ora.Substring(2, 2)), 0)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Decodes the day-count text relative to the base date. A leading "1" adds the remaining
        ''' digits as days, a leading "0" subtracts them, and any other leading digit leaves the
        ''' base date. For example, "100005" is five days after the base date and "000010" is ten
        ''' days before it. NULL_DATE, blank and non-numeric text give Nothing.
        ''' </summary>
        Public Shared Function StringToDate(ByVal value As String) As Nullable(Of DateTime)
            Dim baseDate As New DateTime(1979, 12, 31)
            If value = NULL_DATE OrElse String.IsNullOrWhiteSpace(value) OrElse Not IsNumeric(value) Then
                Return Nothing
            Else
                Dim ggd As Integer = 0
                If value.StartsWith("1") Then
                    ggd = CInt(value.Substring(1))
                End If
                If value.StartsWith("0") Then
                    ggd = -CInt(value.Substring(1))
                End If
                Return baseDate.AddDays(ggd).Date
            End If
        End Function

        ''' <summary>
        ''' Same as StringToDate, but returns the default Date value instead of Nothing.
        ''' </summary>
        Public Shared Function StringToDate2(ByVal value As String) As Date
            Dim d As Nullable(Of DateTime) = StringToDate(value)
            If Not d.HasValue Then
                Return Nothing
            Else
                Return d.Value
            End If
        End Function

        ''' <summary>
        ''' Inverse of StringToDate. Nothing or the default DateTime give NULL_DATE. Otherwise the
        ''' absolute day difference from the base date is padded to five digits and prefixed "1"
        ''' when later, or "0" when equal or earlier. Five days after gives "100005" and the base
        ''' date itself gives "000000". Counts of 100000 or more produce more than five digits.
        ''' </summary>
        Public Shared Function DateToString(ByVal data As Nullable(Of DateTime)) As String
            Dim baseDate As New DateTime(1979, 12, 31)
            If Not data.HasValue OrElse data.Value = Nothing Then
                Return NULL_DATE
            Else
                Dim d As DateTime = data.Value
                Dim ggd As Long = DateDiff(DateInterval.Day, baseDate, d)
                Dim s As String

                s = Math.Abs(ggd).ToString("00000")
                If ggd > 0 Then
                    s = "1" & s
                Else
                    s = "0" & s
                End If

                Return s
            End If
        End Function

        ''' <summary>
        ''' DBNull and the default DateTime both become Nothing. CDate throws for values that cannot
        ''' be converted.
        ''' </summary>
        Public Shared Function DbNullToNullableDate(ByVal input As Object) As Nullable(Of DateTime)
            If IsDBNull(input) Then
                Return Nothing
            Else
                Dim d As DateTime = CDate(input)
                If d = Nothing Then
                    Return Nothing
                Else
                    Return d
                End If
            End If
        End Function

        ''' <summary>
        ''' DateToNullable and NullableToDate treat the default DateTime as the missing value.
        ''' </summary>
        Public Shared Function DateToNullable(ByVal value As DateTime) As Nullable(Of DateTime)
            If value = Nothing Then
                Return Nothing
            Else
                Return value
            End If
        End Function

        Public Shared Function NullableToDate(ByVal value As Nullable(Of DateTime)) As DateTime
            If value Is Nothing Then
                Return Nothing
            Else
                Return value.Value
            End If
        End Function

        ''' <summary>
        ''' -1 stands for a missing integer. IntegerToNullable maps it to Nothing and
        ''' NullableToInteger maps Nothing back to -1, so a real -1 cannot pass through this pair.
        ''' </summary>
        Public Shared Function IntegerToNullable(ByVal value As Integer) As Nullable(Of Integer)
            If value = -1 Then
                Return Nothing
            Else
                Return value
            End If
        End Function

        Public Shared Function NullableToInteger(ByVal value As Nullable(Of Integer)) As Integer
            If value Is Nothing Then
                Return -1
            Else
                Return value.Value
            End If
        End Function

        ''' <summary>
        ''' The values are concatenated as given, with no quoting.
        ''' </summary>
        Public Shared Function BuildConnectionString(ByVal server As String, ByVal nomeDb As String, ByVal nomeUtente As String, ByVal password As String) As String
            Return "Server Name=" & server & ";Database Name=" & nomeDb & ";UID=" & nomeUtente & ";PWD=" & password
        End Function

        ''' <summary>
        ''' Parses with the connection-string builder of the registered Pervasive.Data.SqlClient
        ''' provider, then reads the Host, DatabaseName, UserID and Password keys into the ByRef
        ''' arguments.
        ''' </summary>
        Public Shared Sub ParseConnectionString(ByVal nativeConnectionString As String, ByRef server As String, ByRef nomeDb As String, ByRef nomeUtente As String, ByRef password As String)
            Dim sb As System.Data.Common.DbConnectionStringBuilder
            sb = System.Data.Common.DbProviderFactories.GetFactory("Pervasive.Data.SqlClient").CreateConnectionStringBuilder()
            sb.ConnectionString = nativeConnectionString

            server = CStr(sb("Host"))
            nomeDb = CStr(sb("DatabaseName"))
            nomeUtente = CStr(sb("UserID"))
            password = CStr(sb("Password"))
        End Sub

        ''' <summary>
        ''' Used by AddNewPar to normalize each parameter value by its declared type.
        ''' </summary>
        Private Shared Function NormalizeParameterValue(ByVal parValue As Object, ByVal parType As PsqlDbType) As Object
            Select Case parType
                Case PsqlDbType.DateTime
                    Return ConvertHelper.TruncateDateTimeAfterMilliseconds(parValue)

                Case PsqlDbType.Char, PsqlDbType.VarChar
                    Return ConvertHelper.NothingToBlank(parValue)

                Case Else
                    Return parValue
            End Select
        End Function

#End Region

    End Class

End Namespace
