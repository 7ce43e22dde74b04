''' <summary>
''' Carries one VAT entry: its credit and debit amounts with their deductible parts, a purchase or
''' sale category, and the type, line, series and special-case flags of its source transaction.
''' </summary>
Public Class DtoLiquidazioneIva
#Region "Property"
    ''' <summary>
    ''' None is the first member, with value zero, so a new instance's Category is None until set.
    ''' </summary>
    Public Enum EnumCategoriaIva
        None
        Acquisti
        Vendite
    End Enum

    Public Property Credit As Decimal

    Public Property Debit As Decimal

    Public Property Category As EnumCategoriaIva

    Public Property Corisptivi As Boolean

    Public Property AcqstnRvrs As Boolean

    Public Property TransType As String

    Public Property SourceLine As Integer

    Public Property Series As Integer

    Public Property SplitPayment As Boolean

    Public Property CreditoDeducibile As Decimal

    Public Property DebitoDeducibile As Decimal

#End Region
#Region "Funzioni"

#End Region
End Class
