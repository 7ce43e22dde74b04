' Holds process-wide database settings in shared fields. Initialize records the database type, the
' provider type and the connection string. It derives the provider name and the maximum command
' length, then clears ProviderHelper's cached factory. ProviderHelper reads ConnectionString and
' ProviderName when it builds factories and connections. StayConnected decides whether
' ProviderHelper.Disconnect may close the shared connection.
Imports System.Data.Common

Namespace Data.Generic
Public Class ContextBase

    Private Shared _ProviderType As EnProviderType
    Private Shared _DbType As EnDbType
    Private Shared _ConnectionString As String = ""
    Private Shared _ProviderName As String = ""
    Private Shared _MaxSqlCommandLength As Integer
    Private Shared _StayConnected As Boolean

    Public Shared Sub Initialize(dbType As EnDbType, providerType As EnProviderType, connectionString As String)
        _DbType = dbType
        _ProviderType = providerType
        _ConnectionString = connectionString
        ' Only PervasiveSql is accepted, and it sets the maximum command length to 1024 * 512 =
        ' 524288.
        Select Case _DbType
            Case EnDbType.PervasiveSql
                _MaxSqlCommandLength = 1024 * 512
            Case Else
                Throw New ApplicationException("Tipo database non supportato.")
        End Select
        ' Odbc and Native map to the invariant names that DbProviderFactories uses to find the
        ' factory. Any other value throws.
        Select Case _ProviderType
            Case EnProviderType.Odbc
                _ProviderName = "System.Data.Odbc"
            Case EnProviderType.Native
                _ProviderName = "Pervasive.Data.SqlClient"
            Case Else
                Throw New ApplicationException("Tipo provider non supportato.")
        End Select
        ' Without this reset, a factory cached for the earlier provider would still be used after
        ' switching between Odbc and Native.
        ProviderHelper.ResetFactory()
    End Sub

    Public Shared ReadOnly Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
    End Property

    Friend Shared ReadOnly Property ProviderName As String
        Get
            Return _ProviderName
        End Get
    End Property

    Public Shared ReadOnly Property MaxSqlCommandLength As Integer
        Get
            Return _MaxSqlCommandLength
        End Get
    End Property

    Public Shared ReadOnly Property ProviderType As EnProviderType
        Get
            Return _ProviderType
        End Get
    End Property

    Public Shared ReadOnly Property DbType As EnDbType
        Get
            Return _DbType
        End Get
    End Property

    ''' <summary>
    ''' Indica se la connessione deve restare aperta anche quando non ci sono sessioni attive.
    ''' </summary>
    Public Shared Property StayConnected As Boolean
        Get
            Return _StayConnected
        End Get
        Set(value As Boolean)
            _StayConnected = value
        End Set
    End Property

End Class
End Namespace
