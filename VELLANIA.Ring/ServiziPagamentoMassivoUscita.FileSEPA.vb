' Declares a private value type nested in FileSEPA that groups counterpart data, an IBAN, a total
' and a sequence of DtoPagamentoMassivoUscita entries.
Imports VELLANIA.Ring.BO
Partial Public Class ServiziPagamentoMassivoUscita
    Partial Public Class FileSEPA

        Partial Private Structure DtoFileSEPA
            Public Property CardCode As String
            Public Property CardName As String
            Public Property Divisa As String
            Public Property IBAN As String
            ''' <summary>
            ''' DocEntry and NumRata are nullable and may hold Nothing, so check HasValue before
            ''' reading them.
            ''' </summary>
            Public Property DocEntry As Integer?
            Public Property NumRata As Integer?
            Public Property TotPagamento As Decimal
            ''' <summary>
            ''' Copying this structure copies only the sequence reference, so the copies share the
            ''' same items.
            ''' </summary>
            Public Property Rate As IEnumerable(Of DtoPagamentoMassivoUscita)

        End Structure

    End Class

End Class
