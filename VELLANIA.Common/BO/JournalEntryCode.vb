Namespace BO
    ''' <summary>
    ''' The public Code and Name properties read and write the private _Codice and _Descrizione
    ''' fields. Both fields start as empty strings, so an unset instance returns "" rather than
    ''' Nothing.
    ''' </summary>
    Public Class JournalEntryCode
        Private _Codice As String = ""
        Private _Descrizione As String = ""

        Public Property Code() As String
            Get
                Return _Codice
            End Get
            Set(ByVal value As String)
                _Codice = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Descrizione
            End Get
            Set(ByVal value As String)
                _Descrizione = value
            End Set
        End Property
    End Class
End Namespace
