''' <summary>
''' One of the partner properties (QryGroup1 to QryGroup64).
''' </summary>
Public Class CardProperties
    Public Property GroupCode As Integer
    Public Property GroupName As String = ""
End Class
