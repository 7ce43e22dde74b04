Namespace BO
    ''' <summary>
    ''' Record of a failure: the user, a message, stack text and the last SQL text, stamped with the
    ''' date and time the instance was created.
    ''' </summary>
    Public Class Eccezione
        ''' <summary>
        ''' Data and Ora are set at construction. Data holds today's date with the time at midnight,
        ''' and Ora holds the full current timestamp. The setters can overwrite both, for example
        ''' when loading a stored record.
        ''' </summary>
        Private _Data As Date = Date.Today
        Private _Ora As DateTime = DateTime.Now
        ''' <summary>
        ''' The string fields start empty, so the parameterless constructor leaves no Nothing
        ''' values.
        ''' </summary>
        Private _Messaggio As String = ""
        Private _Stack As String = ""
        Private _UltimoSql As String = ""
        Private _Utente As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are stored as given, so a Nothing argument stays Nothing instead of the empty
        ''' default.
        ''' </summary>
        Public Sub New(ByVal utente As String, ByVal messaggio As String, ByVal stack As String, ByVal ultimoSql As String)
            Me._Utente = utente
            Me._Messaggio = messaggio
            Me._Stack = stack
            Me._UltimoSql = ultimoSql
        End Sub

        ''' <summary>
        ''' Same as the four-argument constructor, with UltimoSql left as an empty string.
        ''' </summary>
        Public Sub New(ByVal utente As String, ByVal messaggio As String, ByVal stack As String)
            Me._Utente = utente
            Me._Messaggio = messaggio
            Me._Stack = stack
            Me._UltimoSql = ""
        End Sub

        Public Property Data() As Date
            Get
                Return _Data
            End Get
            Set(ByVal value As Date)
                _Data = value
            End Set
        End Property

        Public Property Ora() As DateTime
            Get
                Return _Ora
            End Get
            Set(ByVal value As DateTime)
                _Ora = value
            End Set
        End Property

        Public Property Messaggio() As String
            Get
                Return _Messaggio
            End Get
            Set(ByVal value As String)
                _Messaggio = value
            End Set
        End Property

        Public Property Stack() As String
            Get
                Return _Stack
            End Get
            Set(ByVal value As String)
                _Stack = value
            End Set
        End Property

        Public Property UltimoSql() As String
            Get
                Return _UltimoSql
            End Get
            Set(ByVal value As String)
                _UltimoSql = value
            End Set
        End Property

        Public Property Utente() As String
            Get
                Return _Utente
            End Get
            Set(ByVal value As String)
                _Utente = value
            End Set
        End Property
    End Class
End Namespace
