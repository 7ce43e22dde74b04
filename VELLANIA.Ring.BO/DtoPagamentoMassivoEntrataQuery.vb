' Groups filter values for a batch of incoming payments: a DocEntries list created up front,
' nullable dates and ids that start with no value, and two strings that start as Nothing.
Imports System.Xml.Serialization
Imports System
Imports System.Collections.Generic

Public Class DtoPagamentoMassivoEntrataQuery
    Public DocEntries As New List(Of Integer)
    Public DataScadenzaDa As Nullable(Of DateTime)
    Public DataScadenzaA As Nullable(Of DateTime)
    Public ModalitaPagamento As String
    Public IdCondizionePagamento As Nullable(Of Integer)
    Public CardCode As String
    Public IdFiliale As Nullable(Of Integer)
End Class
