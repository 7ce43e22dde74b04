' Holds the connection string and the detected database type as shared state for the whole
' process. Initialize has to run before ProviderHelper.Connect, because Connect builds its
' connection from ConnectionString. After opening, ProviderHelper reads the server version and
' reports it back through SetTipoDB, so TipoDB is only meaningful once a connection has been
' opened.
Imports System.Linq.Expressions
Imports System.Linq

Namespace Data.Pervasive.Native

    Public Class ContextBase

        Private Shared _ConnectionString As String = ""
        ''' <summary>
        ''' Stays None until SetTipoDB runs, which happens each time ProviderHelper opens a new
        ''' connection.
        ''' </summary>
        Private Shared _TipoDb As EnTipoDB = EnTipoDB.None

        Public Enum EnTipoDB
            None
            PV7
            PV10
        End Enum

        Public Shared ReadOnly Property TipoDB As EnTipoDB
            Get
                Return _TipoDb
            End Get

        End Property

        ''' <summary>
        ''' Friend, so only code in this assembly, namely ProviderHelper's version check, can change
        ''' the type.
        ''' </summary>
        Friend Shared Sub SetTipoDB(tipo As EnTipoDB)
            _TipoDb = tipo
        End Sub

        Public Shared Sub Initialize(connectionString As String)
            _ConnectionString = connectionString
            If connectionString.Contains("dbq=@") Then
                If connectionString.Contains(";UID=") Then
                    Dim start As Integer = connectionString.IndexOf("dbq=@") + 5
                    Dim finish As Integer = connectionString.IndexOf(";UID=", start)
                    If finish < 0 Then finish = connectionString.Length
                    Dim lngth As Integer = finish - start
                    Dim component As String = connectionString.Substring(start, lngth).Trim(";"c)
                Else
                    Dim component As String = connectionString.Substring(connectionString.IndexOf("dbq=@") + 5).Trim(";"c)
                End If
            End If
        End Sub

        ' Return the actual used connection string
        Public Shared ReadOnly Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
        End Property

    End Class

End Namespace
