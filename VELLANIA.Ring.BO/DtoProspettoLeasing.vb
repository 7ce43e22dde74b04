''' <summary>
''' One year of a leasing contract in the depreciation plan, or one contract at a date. The _Sort
''' fields keep the order when the display fields are blanked from the second year on.
''' </summary>
Public Class DtoProspettoLeasing
    Public Property CodiceBP As String = ""
    Public Property RagioneSociale As String = ""
    Public Property NumeroContratto As String = ""
    Public Property CodiceBP_Sort As String = ""
    Public Property NumeroContratto_Sort As String = ""
    Public Property Anno As Integer
    Public Property DataInizio As Date
    Public Property NumeroRatePeriodiche As Integer
    Public Property NumeroTotaleRate As Integer
    Public Property ImportoCanoneAnticipato As Decimal
    Public Property ImportoCanonePeriodico As Decimal
    Public Property CanoneDeducibileGiornaliero As Decimal
    Public Property ContrattoConcluso As Boolean
    Public Property NumeroDocumenti As Integer
    Public Property ImportoCanoniAnno As Decimal
    Public Property MaxicanoneAnno As Decimal
    Public Property GiorniAnno As Integer
    Public Property DeducibileAnno As Decimal
    Public Property TotaleAnno As Decimal
    Public Property RiscontoAnno As Decimal
    Public Property InteresseForfettario As Decimal
End Class
