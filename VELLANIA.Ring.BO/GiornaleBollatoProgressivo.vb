''' <summary>
''' Records, for one period and year, the page and row ranges and the debit and credit balances; Id
''' and Periodo start as empty strings rather than Nothing.
''' </summary>
Public Class GiornaleBollatoProgressivo

    Public Property Id As String = ""
    Public Property Periodo As String = ""
    Public Property Anno As Integer
    Public Property PaginaIniziale As Integer
    Public Property PaginaFinale As Integer
    Public Property RigaIniziale As Integer
    Public Property RigaFinale As Integer
    Public Property SaldoDare As Decimal
    Public Property SaldoAvere As Decimal

End Class
