''' <summary>
''' Flat record for one business partner document, with its amount split into a part included in the
''' summary and a part excluded from it.
''' </summary>
Public Class DtoDocumentoLeasing
    Public Property ObjectType As String
    Public Property DocEntry As Integer
    Public Property DocNum As Integer
    Public Property DocDate As Date
    Public Property CardCode As String
    Public Property CardName As String
    Public Property ImportoInclusoInProspetto As Decimal
    Public Property ImportoEsclusoProspetto As Decimal
End Class
