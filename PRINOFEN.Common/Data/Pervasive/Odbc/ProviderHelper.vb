' Provides a static ODBC access layer in which every command runs on one shared connection and,
' when one is open, one shared transaction. Session keeps reference counts and calls into this
' class. Connect opens the connection from ContextBase.ConnectionString and records the database
' type. Disconnect, CommitTrans and RollbackTrans only act once Session's counts reach zero, so
' nested sessions share the outermost connection and transaction. The remaining helpers convert
' between .NET values and the stored encodings: day-count date strings, "S"/"N" flags, 1/0 flags
' and -1 for a missing id.
Imports System
Imports System.Data.Odbc
Imports System.Linq

Namespace Data.Pervasive.Odbc

    Public Class ProviderHelper

        ''' <summary>
        ''' Shared by every Execute* call; Connect replaces it whenever it is not open.
        ''' </summary>
        Private Shared _Conn As OdbcConnection
        ''' <summary>
        ''' Nothing when no transaction is active; commands are enlisted in it whenever it is set.
        ''' </summary>
        Private Shared _Trans As OdbcTransaction
        ''' <summary>
        ''' When True, Disconnect leaves the connection open whatever the session count.
        ''' </summary>
        Private Shared _StayConnected As Boolean

        Public Shared Property StayConnected As Boolean
            Get
                Return _StayConnected
            End Get
            Set(value As Boolean)
                _StayConnected = value
            End Set
        End Property

        Public Shared Sub Connect()

            ' An open connection is reused as is, while a closed or broken one is disposed and
            ' replaced, so SetDbVersion runs only for a freshly opened connection.
            If _Conn Is Nothing OrElse _Conn.State <> ConnectionState.Open Then
                If _Conn IsNot Nothing Then _Conn.Dispose()
                _Conn = New OdbcConnection(ContextBase.ConnectionString)
                _Conn.Open()
                SetDbVersion(_Conn)
            End If
        End Sub

        ' Version: only DISCONNECT when no more sessions
        Public Shared Sub Disconnect()

            ' mantengo sempre attiva la connessione se richiesto
            If Not _StayConnected Then

                ' Session.Close lowers the count before calling here, so only the last open
                ' session actually closes the connection. The Finally block disposes and clears it
                ' even if Close throws, so the next Connect starts fresh.
                If Not _Conn Is Nothing AndAlso Session.SessionCount = 0 Then
                    Try
                        If _Conn.State = ConnectionState.Open Then
                            _Conn.Close()
                        End If
                    Catch ex As Exception
                        Throw
                    Finally
                        _Conn.Dispose()
                        _Conn = Nothing
                    End Try
                End If

            End If
        End Sub

        ''' <summary>
        ''' Maps the major part of ServerVersion to a database type. For example "4.10" gives "4"
        ''' and PV7, while "11.30" gives 11 and falls to PV10; a version with no dot or a
        ''' non-numeric prefix leaves None.
        ''' </summary>
        Private Shared Sub SetDbVersion(conn As OdbcConnection)
            Dim v As ContextBase.EnTipoDB = ContextBase.EnTipoDB.None
            Dim versioneStr As String = conn.ServerVersion
            If versioneStr.Contains(".") Then
                versioneStr = versioneStr.Substring(0, versioneStr.IndexOf("."))
                If IsNumeric(versioneStr) Then
                    Select Case CInt(versioneStr)
                        Case 4
                            v = ContextBase.EnTipoDB.PV7
                        Case 12
                            v = ContextBase.EnTipoDB.PV12
                        Case Else
                            v = ContextBase.EnTipoDB.PV10
                    End Select
                End If
            End If
            ContextBase.SetTipoDB(v)
        End Sub

        ''' <summary>
        ''' Ignores both StayConnected and the session count. The disposed connection is no longer
        ''' Open, so a later Connect replaces it.
        ''' </summary>
        Public Shared Sub DisconnectAll()

            If Not _Conn Is Nothing Then
                Try
                    If _Conn.State = ConnectionState.Open Then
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

        Public Shared Function ExecuteReader(sql As String) As OdbcDataReader
            Return ExecuteReader(sql, New OdbcParameter() {})
        End Function

        Public Shared Function ExecuteReader(sql As String, parameters As OdbcParameter()) As OdbcDataReader
            Return ExecuteReader(sql, parameters, CMD_TIMEOUT)
        End Function

        ''' <summary>
        ''' Parameters go on a new command, and an empty array is fine. Binding the shared
        ''' transaction is required, because ADO.NET rejects a command on a connection with a
        ''' pending transaction unless the command carries it.
        ''' </summary>
        Public Shared Function ExecuteReader(sql As String, parameters As OdbcParameter(), timeout As Integer) As OdbcDataReader
            Using cmd = New OdbcCommand(sql, _Conn)
                cmd.CommandTimeout = timeout
                If Not _Trans Is Nothing Then
                    cmd.Transaction = _Trans
                End If
                For Each p As OdbcParameter In parameters
                    cmd.Parameters.Add(p)
                Next
                Return cmd.ExecuteReader()
            End Using
        End Function

        ''' <summary>
        ''' The stored value for a missing date: StringToDate reads it as Nothing and DateToString
        ''' writes it.
        ''' </summary>
        Public Const NULL_DATE As String = "032767"
        Public Const MAX_SQL_COMMAND_LENGTH As Integer = 524288
        ''' <summary>
        ''' The timeout in seconds for the overloads that take none.
        ''' </summary>
        Private Const CMD_TIMEOUT As Integer = 60

        ''' <summary>
        ''' Rebinds a command the caller built to the shared connection and transaction before it
        ''' runs.
        ''' </summary>
        Public Shared Function ExecuteReader(cmd As OdbcCommand, timeout As Integer) As OdbcDataReader

            cmd.CommandTimeout = timeout
            cmd.Connection = _Conn
            If Not _Trans Is Nothing Then
                cmd.Transaction = _Trans
            End If

            Return cmd.ExecuteReader()
        End Function

        Public Shared Function ExecuteReader(cmd As OdbcCommand) As OdbcDataReader
            Return ExecuteReader(cmd, CMD_TIMEOUT)
        End Function

        ''' <summary>
        ''' No CommandTimeout is set here, so the command's default applies rather than CMD_TIMEOUT.
        ''' </summary>
        Public Shared Function ExecuteScalarCommand(sql As String, pars() As OdbcParameter) As Object

            Using cmd As OdbcCommand = New OdbcCommand(sql, _Conn)
                If _Trans IsNot Nothing Then cmd.Transaction = _Trans
                For Each p As OdbcParameter In pars
                    cmd.Parameters.Add(p)
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteScalarCommand(sql As String) As Object

            Using cmd As OdbcCommand = New OdbcCommand(sql, _Conn)
                If Not _Trans Is Nothing Then
                    cmd.Transaction = _Trans
                End If
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Returns the affected-row count from ExecuteNonQuery.
        ''' </summary>
        Public Shared Function ExecuteCommand(sql As String, pars() As OdbcParameter, timeout As Integer) As Integer

            Dim risultato As Integer
            Using cmd As OdbcCommand = New OdbcCommand(sql, _Conn)
                cmd.CommandTimeout = timeout
                If _Trans IsNot Nothing Then cmd.Transaction = _Trans
                For Each p As OdbcParameter In pars
                    cmd.Parameters.Add(p)
                Next
                risultato = cmd.ExecuteNonQuery()
            End Using
            Return risultato
        End Function

        Public Shared Function ExecuteCommand(sql As String, pars() As OdbcParameter) As Integer
            Return ExecuteCommand(sql, pars, CMD_TIMEOUT) 'default timeout = 60 sec
        End Function

        Public Shared Function ExecuteCommand(sql As String) As Integer
            Return ExecuteCommand(sql, New OdbcParameter() {})
        End Function

        ''' <summary>
        ''' VarChar and Char values pass through ConvertHelper.NothingToBlank before being stored;
        ''' other types keep their value unchanged.
        ''' </summary>
        Public Shared Sub AddNewPar(ByRef pars As List(Of OdbcParameter), parName As String, parType As OdbcType, value As Object)
            Dim p As OdbcParameter = New OdbcParameter(parName, parType)
            p.Value = NothingParameterToBlank(value, parType)
            pars.Add(p)
        End Sub

        Public Shared Function GetNextId(tableName As String) As Integer
            Return GetNextId("Id", tableName)
        End Function

        ''' <summary>
        ''' Returns MAX + 1, so a highest value of 41 gives 42. An empty table yields DBNull and so
        ''' 1.
        ''' </summary>
        Public Shared Function GetNextId(fieldName As String, tableName As String) As Integer
            Dim id As Object = ExecuteScalarCommand("SELECT MAX(" & fieldName & ") FROM " & tableName)
            If id Is Nothing Then
                Return 1
            Else
                If IsDBNull(id) Then
                    Return 1
                Else
                    Return CInt(id) + 1
                End If
            End If
        End Function

        ''' <summary>
        ''' Scans every numeric value and compares them as Double rather than using MAX, which on a
        ''' text column would order lexically. For example "7", "12" and "3" keep 12 and return
        ''' "13"; when no rows match, the result is "1".
        ''' </summary>
        Public Shared Function GetNextKey(fieldName As String, tableName As String) As String
            Dim id As Object = Nothing
            Using rdr As OdbcDataReader = ExecuteReader("SELECT " & fieldName & " FROM " & tableName & " WHERE ISNUMERIC(" & fieldName & ")=1")
                While rdr.Read()
                    If Not rdr.IsDBNull(0) AndAlso (id Is Nothing OrElse CDbl(rdr.GetValue(0)) > CDbl(id)) Then id = rdr.GetValue(0)
                End While
            End Using
            If id Is Nothing Then
                Return "1"
            Else
                If IsDBNull(id) Then
                    Return "1"
                Else
                    Return (CInt(id) + 1).ToString
                End If
            End If
        End Function

        ''' <summary>
        ''' Same scheme as GetNextId, but on the Cod column and returned as text, e.g. MAX 9 gives
        ''' "10".
        ''' </summary>
        Public Shared Function GetNextCod(tableName As String) As String
            Dim id As Object = ExecuteScalarCommand("SELECT MAX(Cod) FROM " & tableName)
            If id Is Nothing Then
                Return "1"
            Else
                If IsDBNull(id) Then
                    Return "1"
                Else
                    Return (CInt(id) + 1).ToString
                End If
            End If
        End Function

        Public Shared Function DbNullToBlank(input As Object) As Object
            If IsDBNull(input) Then
                Return ""
            Else
                Return input
            End If
        End Function

        Public Shared Function DbNullToZero(input As Object) As Object
            If IsDBNull(input) Then
                Return 0
            Else
                Return input
            End If
        End Function

        ''' <summary>
        ''' Only "S" in either case is True; any other text, including Nothing, is False.
        ''' </summary>
        Public Shared Function StringToBool(s As String) As Boolean
            If String.Equals(s, "S", StringComparison.OrdinalIgnoreCase) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function BoolToString(b As Boolean) As String
            If b Then
                Return "S"
            Else
                Return "N"
            End If
        End Function

        ''' <summary>
        ''' Only exactly 1 maps to True.
        ''' </summary>
        Public Shared Function IntToBool(value As Integer) As Boolean
            If value = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function BoolToInt(value As Boolean) As Integer
            If value Then
                Return 1
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' -1 stands for a missing id, and IntegerToIdNullable reverses the mapping.
        ''' </summary>
        Public Shared Function IdNullableToInteger(id As Integer?) As Integer
            If id.HasValue Then
                Return id.Value
            Else
                Return -1
            End If
        End Function

        Public Shared Function IntegerToIdNullable(id As Integer) As Integer?
            If id = -1 Then
                Return Nothing
            Else
                Return New Nullable(Of Integer)(id)
            End If
        End Function

        ''' <summary>
        ''' Needs an open connection, so call it after Session.Open. A second call while a
        ''' transaction exists reuses that transaction.
        ''' </summary>
        Public Shared Sub BeginTrans()
            If _Trans Is Nothing Then
                _Trans = _Conn.BeginTransaction()
            End If
        End Sub

        ''' <summary>
        ''' Session.Close(mode) lowers TransCount first, so the commit happens only when the
        ''' outermost transactional session closes and inner closes do nothing. The Finally block
        ''' clears the transaction even if Commit throws.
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
                    If Not _Trans Is Nothing Then
                        _Trans.Dispose()
                        _Trans = Nothing
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Works like CommitTrans: an inner rollback is not applied on its own, and the outermost
        ''' close decides the outcome.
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
        ''' The time must be exactly four HHMM digits, e.g. "0930" gives 09:30. Any other length
        ''' returns the date alone, and a missing date returns Nothing.
        ''' </summary>
        Public Shared Function StringToDateTime(data As String, ora As String) As Nullable(Of DateTime)
            'HHMM
            Dim str As String
            Dim convData As Nullable(Of DateTime) = StringToDate(data)
            If Not convData.HasValue OrElse ora.Length <> 4 Then
                Return convData
            End If
            str = ora.Substring(0, 2)
            Dim hora As Integer = CInt(str)
            str = ora.Substring(2, 2)
            Dim minuti As Integer = CInt(str)
            Return New DateTime(convData.Value.Year, convData.Value.Month, convData.Value.Day, hora, minuti, 0)
        End Function

        ''' <summary>
        ''' The first digit is the sign ("1" is after the base date, "0" is before) and the rest is
        ''' a day count from 1979-12-31. For example "100365" is +365, giving 1980-12-30, and
        ''' "000010" gives 1979-12-21. Any other first digit leaves 0 days, which is the base date.
        ''' NULL_DATE is checked first, so it is never decoded as a day count.
        ''' </summary>
        Public Shared Function StringToDate(value As String) As Nullable(Of DateTime)
            Dim basedate As New DateTime(1979, 12, 31)
            Dim giorni As Integer

            If value = NULL_DATE OrElse String.IsNullOrWhiteSpace(value) OrElse Not IsNumeric(value) Then
                Return Nothing
            End If

            giorni = 0
            If value.StartsWith("1") Then
                giorni = CInt(value.Substring(1))
            End If
            If value.StartsWith("0") Then
                giorni = -(CInt(value.Substring(1)))
            End If

            Return basedate.AddDays(giorni).Date
        End Function

        ' Returns MinValue is date is NULL
        Public Shared Function StringToDate2(value As String) As DateTime
            Dim dt As Nullable(Of DateTime) = StringToDate(value)
            If Not dt.HasValue Then
                Return DateTime.MinValue
            Else
                Return dt.Value
            End If
        End Function

        ' Represent NULL dates as '032767' as PSQL
        Public Shared Function DateToString(data As Nullable(Of DateTime)) As String
            Dim basedate As New DateTime(1979, 12, 31)
            Dim risultato As String

            If Not data.HasValue OrElse data.Value = Date.MinValue Then
                risultato = NULL_DATE
            Else
                Dim d1 As DateTime = data.Value
                Dim base As DateTime = basedate
                Dim giorni As Long = DateDiff(DateInterval.Day, base, d1)
                risultato = Math.Abs(giorni).ToString("00000")
                If giorni > 0 Then
                    risultato = "1" + risultato
                Else
                    risultato = "0" + risultato
                End If
            End If
            Return risultato
        End Function

        ''' <summary>
        ''' A non-null value must already be a DateTime; CType does not parse text.
        ''' </summary>
        Public Shared Function DbNullToNullableDate(input As Object) As Nullable(Of DateTime)
            If IsDBNull(input) Then
                Return Nothing
            Else
                Return CType(input, DateTime)
            End If
        End Function

        Public Shared Function NullableDateToDbNull(value As Nullable(Of DateTime)) As Object
            If value.HasValue Then
                Return value.Value
            Else
                Return DBNull.Value
            End If
        End Function

        ''' <summary>
        ''' The MinValue sentinel becomes Nothing, and NullableToDate reverses this.
        ''' </summary>
        Public Shared Function DateToNullable(value As DateTime) As Nullable(Of DateTime)
            If value = DateTime.MinValue Then
                Return Nothing
            Else
                Return New Nullable(Of DateTime)(value)
            End If
        End Function

        Public Shared Function NullableToDate(value As Nullable(Of DateTime)) As DateTime
            If value.HasValue Then
                Return value.Value
            Else
                Return DateTime.MinValue
            End If
        End Function

        ''' <summary>
        ''' Versions "4", "5" or empty select the Client Interface driver, "12" selects the Unicode
        ''' driver, and any other value returns an empty string. The result includes the "dbq=@" and
        ''' ";UID=" segments that ContextBase.Initialize looks for.
        ''' </summary>
        Public Shared Function BuildConnectionString(versioneDb As String,
                                                     server As String,
                                                     nomeDb As String,
                                                     nomeUtente As String,
                                                     password As String) As String
            BuildConnectionString = ""
            Select Case versioneDb
                Case "4", "5", ""
                    BuildConnectionString = "Driver={Pervasive ODBC Client Interface};ServerName=" & server & ";dbq=@" & nomeDb & ";UID=" & nomeUtente & ";PWD=" & password
                Case "12"
                    BuildConnectionString = "Driver={Pervasive ODBC Unicode Interface};ServerName=" & server & ";dbq=@" & nomeDb & ";UID=" & nomeUtente & ";PWD=" & password
            End Select
        End Function

        ''' <summary>
        ''' Only character types are normalised; other types keep Nothing as it is.
        ''' </summary>
        Private Shared Function NothingParameterToBlank(parValue As Object, parType As OdbcType) As Object
            Select Case parType
                Case OdbcType.VarChar, OdbcType.Char
                    Return ConvertHelper.NothingToBlank(parValue)
                Case Else
                    Return parValue
            End Select
        End Function
    End Class

End Namespace
