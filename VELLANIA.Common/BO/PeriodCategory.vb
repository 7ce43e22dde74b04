Namespace BO

    ''' <summary>
    ''' Inherits PeriodCategory unchanged and declares no members, giving a distinct type with the
    ''' same data.
    ''' </summary>
    Public Class PeriodCategorySconosciuto
        Inherits PeriodCategory
    End Class

    ''' <summary>
    ''' Data holder for a period: an integer key, a year number, a name, a financial-year date and a
    ''' from/to posting date range.
    ''' </summary>
    Public Class PeriodCategory
        ''' <summary>
        ''' The Integer and Date fields have no initialiser. They start at 0 and at the minimum Date
        ''' value (1 January of year 1) until assigned. Only _PeriodName is initialised, to an empty
        ''' string.
        ''' </summary>
        Private _AbsEntry As Integer
        Private _Year As Integer
        Private _PeriodName As String = ""
        Private _FinancYear As Date
        Private _FromPostingDate As Date
        Private _ToPostingDate As Date

        Public Property AbsEntry() As Integer
            Get
                Return _AbsEntry
            End Get
            Set(ByVal value As Integer)
                _AbsEntry = value
            End Set
        End Property

        Public Property Year() As Integer
            Get
                Return _Year
            End Get
            Set(ByVal value As Integer)
                _Year = value
            End Set
        End Property

        Public Property PeriodName() As String
            Get
                Return _PeriodName
            End Get
            Set(ByVal value As String)
                _PeriodName = value
            End Set
        End Property

        ''' <summary>
        ''' FinancYear is a Date, not a year number like Year, so compare it as a date.
        ''' </summary>
        Public Property FinancYear() As Date
            Get
                Return _FinancYear
            End Get
            Set(ByVal value As Date)
                _FinancYear = value
            End Set
        End Property

        ''' <summary>
        ''' The setters do not check that FromPostingDate is on or before ToPostingDate; callers
        ''' keep the range ordered.
        ''' </summary>
        Public Property FromPostingDate() As Date
            Get
                Return _FromPostingDate
            End Get
            Set(ByVal value As Date)
                _FromPostingDate = value
            End Set
        End Property

        Public Property ToPostingDate() As Date
            Get
                Return _ToPostingDate
            End Get
            Set(ByVal value As Date)
                _ToPostingDate = value
            End Set
        End Property
    End Class
End Namespace
