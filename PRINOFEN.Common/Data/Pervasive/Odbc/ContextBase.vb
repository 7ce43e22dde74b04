' Holds process-wide ODBC settings: the connection string given to Initialize and a database type
' that only code in the same assembly can set. It also passes a connection-keeping flag and a
' disconnect call straight through to ProviderHelper. No connection is opened here.
Imports PRINOFEN.Common.Data.Pervasive
Imports PRINOFEN.Common.Data.SQL
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Common

Namespace Data.Pervasive.Odbc
Public Class ContextBase

    ''' <summary>
    ''' None is the value until SetTipoDB is called.
    ''' </summary>
    Public Enum EnTipoDB
        None
        PV7
        PV10
        PV12
    End Enum

    Private Shared _ConnectionString As String = ""
    Private Shared _TipoDb As EnTipoDB = EnTipoDB.None
    Public Shared ReadOnly Property TipoDB() As EnTipoDB
        Get
            Return _TipoDb
        End Get
    End Property
    Friend Shared Sub SetTipoDB(ByVal tipo As EnTipoDB)
        _TipoDb = tipo
    End Sub


    Public Shared Sub Initialize(ByVal connectionString As String)
        ' Each call replaces the stored connection string without validating it.
        _ConnectionString = connectionString
        If connectionString.Contains("dbq=@") Then
            If connectionString.IndexOf(";UID=", connectionString.IndexOf("dbq=@")) >= 0 Then
                Dim start As Integer = connectionString.IndexOf("dbq=@") + 5
                Dim length As Integer = connectionString.IndexOf(";UID=", start) - start
                Dim databasePath As String = connectionString.Substring(start, length).Trim(";"c)
            Else
                Dim databasePath As String = connectionString.Substring(connectionString.IndexOf("dbq=@") + 5).Trim(";"c)
            End If
        End If
    End Sub

    Public Shared ReadOnly Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes ProviderHelper.StayConnected directly, so the value is shared with every
    ''' other user of ProviderHelper.
    ''' </summary>
    Public Shared Property StayConnected() As Boolean
        Get
            Return ProviderHelper.StayConnected
        End Get
        Set(ByVal value As Boolean)
            ProviderHelper.StayConnected = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to ProviderHelper.DisconnectAll and leaves StayConnected unchanged.
    ''' </summary>
    Public Shared Sub Disconnetti()
        ProviderHelper.DisconnectAll()
    End Sub

End Class
End Namespace
