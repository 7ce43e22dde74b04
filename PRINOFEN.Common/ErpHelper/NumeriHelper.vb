' Decimal helpers for half-away-from-zero rounding and percentage-of-amount calculation, the
' rounded percentage overload wrapping the raw one.
Namespace ErpHelper
Public Class NumeriHelper
    Public Shared Function Arrotonda(value As Decimal) As Decimal
        Return Arrotonda(value, 0)
    End Function
    Public Shared Function Arrotonda(value As Decimal, numeroDecimali As Integer) As Decimal
        ' Midpoints round away from zero: 2.5 gives 3, -2.5 gives -3.
        Return Decimal.Round(value, numeroDecimali, MidpointRounding.AwayFromZero)
    End Function
    Public Shared Function CalcolaPercentualeImporto(importo As Decimal, percentuale As Decimal, numeroDecimali As Integer) As Decimal
        Return Arrotonda(CalcolaPercentualeImporto(importo, percentuale), numeroDecimali)
    End Function
    Public Shared Function CalcolaPercentualeImporto(importo As Decimal, percentuale As Decimal) As Decimal
        ' Unrounded result; 200 at 15 percent gives 30.
        Return importo * (percentuale / 100)
    End Function
End Class
End Namespace
