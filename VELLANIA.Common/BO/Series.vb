Namespace BO

    ''' <summary>
    ''' Pairs a numeric Series value with a name and a period indicator string.
    ''' </summary>
    Public Class Series
        ''' <summary>
        ''' None of these fields has an initialiser. Series starts at 0, and Name and
        ''' PeriodIndicator return Nothing until set, so callers must handle null strings.
        ''' </summary>
        Private _Series As Integer
        Private _Name As String
        Private _PeriodIndicator As String

        Public Property Series() As Integer
            Get
                Return _Series
            End Get
            Set(ByVal value As Integer)
                _Series = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' PeriodIndicator is a plain string here, not a PeriodIndicator object.
        ''' </summary>
        Public Property PeriodIndicator() As String
            Get
                Return _PeriodIndicator
            End Get
            Set(ByVal value As String)
                _PeriodIndicator = value
            End Set
        End Property

    End Class
End Namespace
