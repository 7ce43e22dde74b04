''' <summary>
''' Holds one row of a ledger detail. It carries dates, references, series and the counterpart
''' account. Its debit, credit and running balance amounts are each kept twice, once in internal and
''' once in external currency.
''' </summary>
Public Class DtoMastriniProvvisoriDettaglio
    Public Property Provvisoria As Boolean
    Public Property TipoRiga As String = ""
    Public Property TipoRegistrazione As String = ""
    ''' <summary>
    ''' An unset date keeps Date's default, midnight of 1 January of year 1, rather than Nothing.
    ''' </summary>
    Public Property DataRegistrazione As Date
    Public Property DataScadenza As Date
    Public Property DataDocumento As Date
    Public Property CodiceBpConto As String = ""
    Public Property NomeSerie As String = ""
    Public Property TipoDoc As String = ""
    Public Property TipoDocNumero As String = ""
    Public Property IdDocumento As Integer
    Public Property NumeroTransazione As String = ""
    Public Property Riferimento1 As String = ""
    Public Property Riferimento2 As String = ""
    Public Property Riferimento3 As String = ""
    Public Property Osservazioni As String = ""
    Public Property ContoContropartita As String = ""
    Public Property DescrizioneConto As String = ""
    Public Property DareDivisaInterna As Decimal
    Public Property AvereDivisaInterna As Decimal
    ''' <summary>
    ''' The running balance is not computed here; whoever fills the rows must set it in row order.
    ''' </summary>
    Public Property SaldoAccumulatoDivisaInterna As Decimal
    Public Property DareDivisaEsterna As Decimal
    Public Property AvereDivisaEsterna As Decimal
    Public Property SaldoAccumulatoDivisaEsterna As Decimal
    ''' <summary>
    ''' A separate string from NumeroTransazione, set independently of it.
    ''' </summary>
    Public Property NumeroTransazionePerOrdinamento As String = ""
    Public Property Id As Integer
End Class
