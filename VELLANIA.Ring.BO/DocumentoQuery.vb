' Lists the SAPbobsCOM object types a query covers; the constructor creates the list empty, so it
' is never Nothing after construction.
Imports System.Xml.Serialization
Imports System.Collections.Generic

Public Class DocumentoQuery
    Public TipiDocumento As IList(Of SAPbobsCOM.BoObjectTypes)

    Public Sub New()
        TipiDocumento = New List(Of SAPbobsCOM.BoObjectTypes)
    End Sub
End Class
