' Flat record that carries the data for the group VAT settlement report. It holds the period
' header, the totals, the payment detail, and the name and amounts of one company, all as plain
' values with no logic of their own.
Imports System

Public Class DtoRptLiquidazioneIvaDiGruppo

    'Dettaglio periodo precedente ed anno precedente
    Public Property CodicePeriodo As String = ""
    Public Property DescrizionePeriodo As String = ""
    Public Property Anno As Integer
    Public Property PeriodoPrecedenteCredito As Decimal
    Public Property AnnoPrecedenteCredito As Decimal

    'Variabili Totali
    Public Property SommaDebitoSocieta As Decimal
    Public Property SommaCreditoSocieta As Decimal
    Public Property TotaleSommaDebito As Decimal
    Public Property TotaleSommaCredito As Decimal
    Public Property TotaleImpostaDebito As Decimal
    Public Property TotaleImpostaCredito As Decimal

    'Dettaglio Pagamento
    Public Property ImportoPagato As Decimal
    ''' <summary>
    ''' This is text, unlike the nullable date in LiquidazioneIvaDiGruppo, so any date formatting
    ''' must happen before the value is set.
    ''' </summary>
    Public Property DataPagamento As String = ""
    Public Property MotivoPagamento As String = ""
    Public Property UfficioImposte As String = ""
    Public Property ModalitaPagamento As String = ""

    'Società
    Public Property SocRagioneSociale As String = ""
    Public Property SocImportoIvaDebito As Decimal
    Public Property SocImportoIvaCredito As Decimal

End Class
