''' <summary>
''' Pairs an amount with a month number; marked Obsolete, so uses are flagged.
''' </summary>
<Obsolete> Public Class DtoLiqIvaCreditoMese
    Public Property Importo As Double

    Public Property Mese As Integer

End Class
