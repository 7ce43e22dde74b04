''' <summary>
''' One of the ERP's activity types (OCLT).
''' </summary>
Public Class ActivityType
    Public Property Code As Integer
    Public Property Name As String = ""
End Class
