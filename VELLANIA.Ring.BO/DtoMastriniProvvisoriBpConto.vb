''' <summary>
''' Holds a code with its description and opening balances in internal and external currency.
''' </summary>
Public Class DtoMastriniProvvisoriBpConto
    Public Property CodiceBpConto As String = ""
    Public Property Descrizione As String = ""
    Public Property SaldoInizialeDivisaInterna As Decimal
    Public Property SaldoInizialeDivisaEsterna As Decimal
End Class
