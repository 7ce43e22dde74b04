' Models one group VAT settlement for a period and year, and derives every total from its list of
' member companies. The debit and credit amounts of the companies are summed separately. The
' credits carried over from the previous period and year are added to the credit side only. The
' difference between the two sides gives a tax due or a credit, and never both at once. Each
' derived property reads the current list on every access, so adding or changing a company changes
' the totals at once.
Imports System
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Class LiquidazioneIvaDiGruppo Mapped on table RB_LiquidazioneIvaDiGruppo.
''' UDO BRABENEX_LiqIvaGrp
''' </summary>
Public Class LiquidazioneIvaDiGruppo

    Public Shadows Const CODICE_UDO As String = "BRABENEX_LiqIvaGrp"

    Public Property Id As String = ""
    Public Property Periodo As String = ""
    Public Property Anno As Integer

    ''' <summary>
    ''' In realtà tutte le società del gruppo condividono lo stesso numero in questa colonna
    ''' </summary>
    Public Property PaginaIniziale As Integer

    Public Property PaginaFinale As Integer

    Public Property PeriodoPrecedenteCredito As Decimal
    Public Property AnnoPrecedenteCredito As Decimal

    ''' <summary>
    ''' The list starts empty, so every sum returns zero until companies are added. Setting it to
    ''' Nothing would make each derived total throw when it calls Sum.
    ''' </summary>
    Public Overridable Property ElencoSocieta() As IList(Of Societa) = New List(Of Societa)
    Public ReadOnly Property SommaDebitoSocieta As Decimal
        Get
            Return ElencoSocieta.Sum(Function(s) s.ImportoIvaDebito)
        End Get
    End Property
    Public ReadOnly Property SommaCreditoSocieta As Decimal
        Get
            Return ElencoSocieta.Sum(Function(s) s.ImportoIvaCredito)
        End Get
    End Property

    Public ReadOnly Property TotaleSommaDebito As Decimal
        Get
            Return SommaDebitoSocieta
        End Get
    End Property

    Public ReadOnly Property TotaleSommaCredito As Decimal
        Get
            ' For example, company credits of 300, a previous-year credit of 50 and a
            ' previous-period credit of 20 give 370.
            Return SommaCreditoSocieta + AnnoPrecedenteCredito + PeriodoPrecedenteCredito
        End Get
    End Property

    Public ReadOnly Property TotaleImpostaDebito As Decimal
        Get
            Dim diff As Decimal = TotaleSommaDebito - TotaleSommaCredito

            ' Negative results are clamped to zero. With a debit of 500 and a credit of 370 this
            ' returns 130, and TotaleImpostaCredito returns 0. When both sides are equal, both
            ' properties return 0.
            Return If(diff > 0, diff, 0)
        End Get
    End Property

    Public ReadOnly Property TotaleImpostaCredito As Decimal
        Get
            Dim diff As Decimal = TotaleSommaCredito - TotaleSommaDebito

            Return If(diff > 0, diff, 0)
        End Get
    End Property

    Public Property ImportoPagato As Decimal
    ''' <summary>
    ''' This is nullable, so a settlement with no recorded payment has no date.
    ''' </summary>
    Public Property DataPagamento As Nullable(Of Date)
    Public Property MotivoPagamento As String = ""
    Public Property UfficioImposte As String = ""
    Public Property ModalitaPagamento As String = ""

    ''' <summary>
    ''' Dettaglio Società.
    ''' </summary>
    Public Class Societa

        Public Property NomeDatabase As String = ""
        Public Property RagioneSociale As String = ""

        ''' <summary>
        ''' These amounts are summed into the totals whatever the value of LiquidazioneIvaPresente,
        ''' so a missing settlement counts with whatever amounts it holds.
        ''' </summary>
        Public Property ImportoIvaDebito As Decimal
        Public Property ImportoIvaCredito As Decimal

        ''' <summary>
        ''' Non è stato possibile ottenere il dato, la liquidazione iva non è stata generata
        ''' </summary>
        Public Property LiquidazioneIvaPresente As Boolean

    End Class

End Class
