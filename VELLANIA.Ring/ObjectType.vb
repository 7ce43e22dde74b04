''' <summary>
''' The ERP's object type codes, as the client hands them (BusinessObjectInfo.Type, the ObjType column of a document matrix)
''' and as series are asked for by document type.
''' </summary>
Public NotInheritable Class ObjectType
    Public Const oInvoices As String = "13"
    Public Const OINV As String = oInvoices
    Public Const PagamentiInEntrata As String = "24"
    Public Const oPurchaseInvoices As String = "18"
    Public Const oPurchaseDeliveryNotes As String = "20"
    Public Const oPurchaseReturns As String = "21"
    Public Const oPurchaseOrders As String = "22"
End Class
