' Turns database security on and off and manages database users through a provider chosen by
' Initialize, which must run first. Each public method opens its own connection into the shared
' _Conn and runs statements through the nested SecurityHelper. SecurityHelper reaches _Conn and
' the stored passwords and group name via ExecuteCommand and ExecuteReader. Each method then
' closes and disposes the connection. Only AttivaSecurity uses a transaction; elsewhere _Tran is
' Nothing, so statements run without one.
Namespace Data.Pervasive

    Public Class SecurityManager

#Region "Fields"

        ''' <summary>
        ''' Set by Initialize; every connection and command here is created from it.
        ''' </summary>
        Private Shared _Factory As System.Data.Common.DbProviderFactory
        Private Shared _ConnectionString As String
        Private Shared _Conn As System.Data.Common.DbConnection
        Private Shared _Tran As System.Data.Common.DbTransaction
        ''' <summary>
        ''' Master password, group name and user password are kept from Initialize and spliced into
        ''' the security statements.
        ''' </summary>
        Private Shared _PwdMaster As String
        Private Shared _NomeGruppo As String
        Private Shared _PwdUtente As String

#End Region

#Region "Shared methods"

        ''' <summary>
        ''' Odbc selects System.Data.Odbc and Native selects Pervasive.Data.SqlClient. Any other
        ''' value throws before the factory is replaced, after the strings above have already been
        ''' stored.
        ''' </summary>
        Public Shared Sub Initialize(ByVal providerType As EnProviderType, ByVal connectionString As String, ByVal passwordUtente As String, ByVal passwordMaster As String, ByVal nomeGruppo As String)
            _ConnectionString = connectionString
            _PwdUtente = passwordUtente
            _PwdMaster = passwordMaster
            _NomeGruppo = nomeGruppo
            Dim an As String

            Select Case providerType
                Case EnProviderType.Odbc
                    an = "System.Data.Odbc"
                Case EnProviderType.Native
                    an = "Pervasive.Data.SqlClient"
                Case Else
                    Throw New ApplicationException("Tipo provider non supportato.")
            End Select

            _Factory = System.Data.Common.DbProviderFactories.GetFactory(an)
        End Sub

        Private Shared Function Connect() As System.Data.Common.DbConnection
            Dim c As System.Data.Common.DbConnection
            c = _Factory.CreateConnection
            c.ConnectionString = _ConnectionString
            c.Open()
            Return c
        End Function

        ''' <summary>
        ''' Runs on whatever connection _Conn currently holds, so it works only inside one of the
        ''' public methods below.
        ''' </summary>
        Private Shared Sub ExecuteCommand(ByVal sql As String)
            Dim c As System.Data.Common.DbCommand = _Factory.CreateCommand()
            c.Connection = _Conn
            If Not _Tran Is Nothing Then
                c.Transaction = _Tran
            End If
            c.CommandText = sql
            c.ExecuteNonQuery()
            c.Dispose()
        End Sub

        ''' <summary>
        ''' The command is not disposed here, and the caller must close the returned reader.
        ''' </summary>
        Private Shared Function ExecuteReader(ByVal sql As String) As System.Data.Common.DbDataReader
            Dim c As System.Data.Common.DbCommand = _Factory.CreateCommand()
            c.Connection = _Conn
            If Not _Tran Is Nothing Then
                c.Transaction = _Tran
            End If
            c.CommandText = sql
            Dim dr As System.Data.Common.DbDataReader
            dr = c.ExecuteReader()
            Return dr
        End Function

        ''' <summary>
        ''' Enabling security, creating the group, granting it all rights and creating each user run
        ''' in one transaction. Any failure rolls all of them back and rethrows. An empty idUtenti
        ''' still enables security and creates the group.
        ''' </summary>
        Public Shared Sub AttivaSecurity(ByVal idUtenti As IEnumerable(Of String))
            _Conn = Connect()
            Using _Conn
                _Tran = _Conn.BeginTransaction()
                Using _Tran
                    Try
                        SecurityHelper.AttivaSecurity()
                        SecurityHelper.CreaGruppoConPermessiCompleti()
                        For Each idUtente As String In idUtenti
                            SecurityHelper.CreaUtente(idUtente)
                        Next
                        _Tran.Commit()
                    Catch ex As Exception
                        _Tran.Rollback()
                        Throw
                    Finally
                        _Conn.Close()
                        ' Cleared so that later operations, which run without a transaction, do
                        ' not enlist in this finished one.
                        _Tran = Nothing
                    End Try
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Users are dropped before their group, and security is switched off last.
        ''' </summary>
        Public Shared Sub DisattivaSecurity()
            _Conn = Connect()
            Using _Conn
                Try
                    SecurityHelper.EliminaUtentiGruppoBrabeNex()
                    SecurityHelper.EliminaGruppo()
                    SecurityHelper.DisAttivaSecurity()
                Catch ex As Exception
                    Throw
                Finally
                    _Conn.Close()
                End Try
            End Using
        End Sub

        Public Shared Sub CreaUtenteSecurity(ByVal idUtente As String)
            _Conn = Connect()
            Using _Conn
                Try
                    SecurityHelper.CreaUtente(idUtente)
                Catch ex As Exception
                    Throw
                Finally
                    _Conn.Close()
                End Try
            End Using
        End Sub

        Public Shared Sub EliminaUtenteSecurity(ByVal idUtente As String)
            _Conn = Connect()
            Using _Conn
                Try
                    ' The drop is skipped when the name is not found, so removing an unknown user
                    ' raises no error.
                    If SecurityHelper.EsisteUtente(idUtente) Then
                        SecurityHelper.EliminaUtente(idUtente)
                    End If
                Catch ex As Exception
                    Throw
                Finally
                    _Conn.Close()
                End Try
            End Using
        End Sub

        Public Shared Function IsSicurezzaAttiva() As Boolean
            _Conn = Connect()
            Using _Conn
                Try
                    ' Security counts as active when the group's row exists; GetIdGruppoBrabeNex
                    ' returns -1 when it does not.
                    Return (SecurityHelper.GetIdGruppoBrabeNex <> -1)
                Catch ex As Exception
                    Throw
                Finally
                    _Conn.Close()
                End Try
            End Using
        End Function

#Region "SecurityHelper"

        Private Class SecurityHelper

            ''' <summary>
            ''' Doubles single quotes so a value stays inside its quoted literal: it's becomes
            ''' it''s. Nothing is returned as is and concatenates as empty text.
            ''' </summary>
            Private Shared Function EscapeLiteral(ByVal value As String) As String
                If value Is Nothing Then
                    Return value
                End If
                Return value.Replace("'", "''")
            End Function

            Friend Shared Sub AttivaSecurity()
                SecurityManager.ExecuteCommand("SET SECURITY = '" & EscapeLiteral(SecurityManager._PwdMaster) & "' ")
            End Sub

            Friend Shared Sub DisAttivaSecurity()
                SecurityManager.ExecuteCommand("SET SECURITY = NULL")
            End Sub

            Friend Shared Sub CreaGruppoConPermessiCompleti()
                SecurityManager.ExecuteCommand("CREATE GROUP '" & EscapeLiteral(SecurityManager._NomeGruppo) & "' ")
                SecurityManager.ExecuteCommand("GRANT ALL ON * TO '" & EscapeLiteral(SecurityManager._NomeGruppo) & "' ")
            End Sub

            Friend Shared Sub EliminaGruppo()
                SecurityManager.ExecuteCommand("DROP GROUP '" & EscapeLiteral(SecurityManager._NomeGruppo) & "' ")
            End Sub

            Friend Shared Function EsisteUtente(ByVal idUtente As String) As Boolean
                Dim r As System.Data.Common.DbDataReader
                ' Only whether any row comes back matters, and the reader is closed before
                ' returning.
                r = SecurityManager.ExecuteReader("SELECT 1 FROM X$uSER  WHERE Xu$Name = '" & EscapeLiteral(idUtente) & "'")
                Dim found As Boolean = r.HasRows
                r.Close()
                If found Then
                    Return True
                Else
                    Return False
                End If
            End Function

            ''' <summary>
            ''' Every user gets the same password from Initialize and joins the configured group.
            ''' </summary>
            Friend Shared Sub CreaUtente(ByVal idUtente As String)
                SecurityManager.ExecuteCommand("CREATE USER '" & EscapeLiteral(idUtente) & "' WITH PASSWORD '" & EscapeLiteral(SecurityManager._PwdUtente) & "' IN GROUP '" & EscapeLiteral(SecurityManager._NomeGruppo) & "'")
            End Sub

            Friend Shared Sub EliminaUtente(ByVal idUtente As String)
                ' The name is trimmed before quoting, unlike in CreaUtente and EsisteUtente.
                SecurityManager.ExecuteCommand("DROP USER '" & EscapeLiteral(idUtente.Trim) & "' ")
            End Sub

            ''' <summary>
            ''' Selects X$User rows whose Xu$Id equals the id found for the group, excluding the row
            ''' carrying the group's own name; if the group is missing, that id is -1. The names are
            ''' collected and the reader closed before any DROP USER runs on the same connection.
            ''' </summary>
            Friend Shared Sub EliminaUtentiGruppoBrabeNex()
                Dim idGruppo As Integer = -1

                idGruppo = GetIdGruppoBrabeNex()
                Dim dr As System.Data.Common.DbDataReader

                dr = SecurityManager.ExecuteReader("SELECT Xu$Name FROM X$User WHERE Xu$Id = " & idGruppo & " AND Xu$Name <> '" & EscapeLiteral(SecurityManager._NomeGruppo) & "'")
                Dim nomi As New System.Collections.Generic.List(Of String)
                Do While dr.Read
                    nomi.Add(CStr(dr("Xu$Name")))
                Loop
                dr.Close()
                For Each nome As String In nomi
                    EliminaUtente(nome)
                Next
            End Sub

            ''' <summary>
            ''' Only the first matching row is read, and -1 means no row has the group's name.
            ''' </summary>
            Friend Shared Function GetIdGruppoBrabeNex() As Integer
                Dim res As Integer = -1
                Dim dr As System.Data.Common.DbDataReader

                dr = SecurityManager.ExecuteReader("SELECT Xu$Id FROM X$User WHERE Xu$Name = '" & EscapeLiteral(SecurityManager._NomeGruppo) & "' ")
                If dr.HasRows Then
                    dr.Read()
                    res = CInt(dr("Xu$Id"))
                End If
                dr.Close()
                Return res
            End Function

        End Class

#End Region

#End Region

    End Class

End Namespace
