''' <summary>
''' Pairs a VAT group code with a taxable amount, starting empty and zero.
''' </summary>
Public Class DtoPlafond
    Public Property CodiceGruppoIva As String = ""
    Public Property Imponibile As Decimal
End Class
