Namespace BO
    ''' <summary>
    ''' Adds nothing to Currency; its state and behaviour come from the base class.
    ''' </summary>
    Public Class CurrencySconosciuta
        Inherits Currency
    End Class

    Public Class Currency

        ''' <summary>
        ''' Both codes start empty instead of Nothing.
        ''' </summary>
        Public Sub New()
            Code = ""
            IsoCode = ""
        End Sub

        Public Property Code() As String
        Public Property IsoCode() As String

    End Class
End Namespace
