''' <summary>
''' Holds one leasing report row for the contract number and year it carries: contract dates,
''' instalment count and periodicity, and the asset, advance, financed and redemption values, then
''' ValoreA to ValoreF and ValoreComplessivo. Nothing here computes or checks these amounts, so any
''' total relationship is up to the code that fills them.
''' </summary>
Public Class DtoRptLeasing2427

    Public Property NumeroContratto As String
    Public Property Anno As Integer

    Public Property DescrizioneBene As String
    Public Property DataContratto As Date
    Public Property DataInizio As Date
    Public Property DataFine As Date
    Public Property NumeroRatePeriodiche As Integer
    Public Property Periodicita As String
    Public Property ValoreBene As Decimal
    Public Property ImportoCanoneAnticipato As Decimal
    Public Property ValoreFinanziato As Decimal
    Public Property ValoreRiscatto As Decimal

    Public Property ValoreA As Decimal
    Public Property ValoreB As Decimal
    Public Property ValoreC As Decimal
    Public Property ValoreD As Decimal
    Public Property ValoreE As Decimal
    Public Property ValoreF As Decimal

    Public Property ValoreComplessivo As Decimal

End Class
