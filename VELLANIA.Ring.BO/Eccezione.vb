''' <summary>
''' Records one error occurrence with its Utente, Messaggio, Stack and UltimoSql texts. Field
''' initializers run for every new instance before any constructor body, so Data gets the creation
''' day at midnight through Date.Today and Ora gets the full creation timestamp through
''' DateTime.Now. The four-argument constructor fills all four text fields, while the three-argument
''' one sets UltimoSql to an empty string. The parameterless constructor leaves all four texts as
''' Nothing, and every property stays writable afterwards.
''' </summary>
Public Class Eccezione

    Private _Data As Date = Date.Today
    Private _Ora As DateTime = DateTime.Now()
    Private _Messaggio As String
    Private _Stack As String
    Private _UltimoSql As String
    Private _Utente As String

#Region "Proprieta"

    Public Property Data() As Date
        Get
            Return Me._Data
        End Get
        Set(ByVal value As Date)
            Me._Data = value
        End Set
    End Property

    Public Property Ora() As DateTime
        Get
            Return Me._Ora
        End Get
        Set(ByVal value As DateTime)
            Me._Ora = value
        End Set
    End Property

    Public Property Messaggio() As String
        Get
            Return Me._Messaggio
        End Get
        Set(ByVal value As String)
            Me._Messaggio = value
        End Set
    End Property

    Public Property Stack() As String
        Get
            Return Me._Stack
        End Get
        Set(ByVal value As String)
            Me._Stack = value
        End Set
    End Property

    Public Property UltimoSql() As String
        Get
            Return Me._UltimoSql
        End Get
        Set(ByVal value As String)
            Me._UltimoSql = value
        End Set
    End Property

    Public Property Utente() As String
        Get
            Return Me._Utente
        End Get
        Set(ByVal value As String)
            Me._Utente = value
        End Set
    End Property

#End Region

#Region "Costruttori"

    Public Sub New()

    End Sub

    Public Sub New(ByVal utente As String, ByVal messaggio As String, ByVal stack As String, ByVal ultimoSql As String)
        Me._Utente = utente
        Me._Messaggio = messaggio
        Me._Stack = stack
        Me._UltimoSql = ultimoSql
    End Sub

    Public Sub New(ByVal utente As String, ByVal messaggio As String, ByVal stack As String)
        Me._Utente = utente
        Me._Messaggio = messaggio
        Me._Stack = stack
        Me._UltimoSql = ""
    End Sub
#End Region

End Class
