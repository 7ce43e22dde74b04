''' <summary>
''' One year of a leasing contract in the instalments-due summary, or its buyout or total row.
''' </summary>
Public Class DtoProspettoScadenzeLeasing
    Public Property CodiceBP As String = ""
    Public Property RagioneSociale As String = ""
    Public Property NumeroContratto As String = ""
    Public Property Anno As Integer
    Public Property CodiceBP_Sort As String = ""
    Public Property NumeroContratto_Sort As String = ""
    Public Property Anno_Sort As Integer
    Public Property ValoreBene As Decimal
    Public Property NumeroRatePeriodiche As Integer
    Public Property ImportoCanonePeriodico As Decimal
    Public Property ContrattoConcluso As Boolean
    Public Property NumeroRateAnnuali As Integer
    Public Property NumeroDocumentiRicevutiAnno As Integer
    Public Property NumeroRateInScadenzaAnno As Integer
    Public Property ImponibileInScadenzaAnno As Decimal
    Public Property TotaleIvatoInScadenzaAnno As Decimal
End Class

''' <summary>
''' The instalments due in one year over every contract.
''' </summary>
Public Class DtoProspettoScadenzeLeasingPerAnno
    Public Property Anno As Integer
    Public Property ImponibileInScadenza As Decimal
    Public Property TotaleIvatoInScadenza As Decimal
End Class
