Imports System.Transactions
Imports VELLANIA.Ring.BO
Partial Public Class ServiziPagamentoMassivoUscita
    Partial Public Class FileSEPA
        ''' <summary>
        ''' As a Structure it is copied on assignment, but copies still share the same Rate
        ''' sequence.
        ''' </summary>
        Private Structure DtoFileSEPA
            Public Property CardCode As String
            Public Property NomeTitolareConto As String
            Public Property Divisa As String
            Public Property IBAN As String
            ''' <summary>
            ''' DocEntry and NumRata may both be Nothing.
            ''' </summary>
            Public Property DocEntry As Integer?
            Public Property NumRata As Integer?
            Public Property TotPagamento As Decimal
            Public Property Rate As IEnumerable(Of DtoPagamentoMassivoUscita)
        End Structure
    End Class
End Class
