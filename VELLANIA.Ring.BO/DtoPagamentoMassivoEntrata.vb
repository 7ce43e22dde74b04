''' <summary>
''' Describes one installment of a document for a bulk payment. It holds the document total and
''' residual, the installment's amount, due date and residual, and the amount to pay. It also
''' carries the payment settings, bank account, discount, project and five distribution rule codes.
''' Amounts are Double, not Decimal.
''' </summary>
Public Class DtoPagamentoMassivoEntrata

    Public Property CardCode As String
    Public Property CardName As String
    Public Property DocEntry As Integer
    Public Property NumDoc As Integer
    Public Property DataDoc As Date
    Public Property TotDoc As Double
    Public Property ResiduoDoc As Double
    Public Property NumRata As Integer
    Public Property NumRate As Integer
    Public Property ImportoRata As Double
    Public Property ScadenzaRata As Date
    Public Property ResiduoRata As Double
    Public Property ImportoPagamento As Double
    Public Property ModalitaPagamento As String
    Public Property CondizionePagamento As String
    Public Property PagamentoBloccato As Boolean
    Public Property Divisa As String
    Public Property CodiceContoBanca As String
    Public Property ImportoSconto As Double
    ''' <summary>
    ''' Nullable, unlike the other numeric fields, so a missing branch stays distinguishable from
    ''' zero.
    ''' </summary>
    Public Property IdFiliale As Integer?
    Public Property CodiceProgetto As String
    Public Property CodiceRegolaDistribuzione1 As String
    Public Property CodiceRegolaDistribuzione2 As String
    Public Property CodiceRegolaDistribuzione3 As String
    Public Property CodiceRegolaDistribuzione4 As String
    Public Property CodiceRegolaDistribuzione5 As String
    Public Property IdDto As String
    ''' <summary>
    ''' Uses the SAP Business One DI API object type enumeration.
    ''' </summary>
    Public Property TipoOggetto As SAPbobsCOM.BoObjectTypes

    Public ReadOnly Property RataStringa As String
        Get
            ' Reads the backing fields of the auto-properties, so NumRata 2 and NumRate 5 yield "2
            ' di 5".
            Return _NumRata & " di " & _NumRate
        End Get
    End Property
End Class
