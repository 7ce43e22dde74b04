Namespace BO
    ''' <summary>
    ''' Plain data holder with auto-properties; each Integer starts at zero until assigned, and the
    ''' percentage is kept as a Decimal.
    ''' </summary>
    Public Class InstallmentLayout
        Public Property PaymentMethodCode() As Integer
        Public Property InstallmentNo() As Integer
        Public Property InstallmentMonth() As Integer
        Public Property InstallmentDays() As Integer
        Public Property InstallmentPercentual() As Decimal
    End Class
End Namespace
