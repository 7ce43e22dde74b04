Namespace BO
    Public Class PeriodIndicator
        ''' <summary>
        ''' There is no initialiser, so Indicator returns Nothing until a value is assigned.
        ''' </summary>
        Private _Indicator As String
        Public Property Indicator() As String
            Get
                Return _Indicator
            End Get
            Set(ByVal value As String)
                _Indicator = value
            End Set
        End Property
    End Class
End Namespace
