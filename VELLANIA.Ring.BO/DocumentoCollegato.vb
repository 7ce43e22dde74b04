''' <summary>
''' Pairs two integer object ids under an object type string, which starts empty rather than
''' Nothing.
''' </summary>
Public Class DocumentoCollegato

#Region "Costructor"
    Sub New()
        ObjectType = ""
    End Sub
#End Region
#Region "Public propeterties"
    Public Property ObjectType As String
    Public Property IdOggetto1 As Integer
    Public Property IdOggetto2 As Integer
#End Region


End Class
