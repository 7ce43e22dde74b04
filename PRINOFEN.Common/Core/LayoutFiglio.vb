' Pairs a layout id and a control id with raw layout bytes.
Namespace Core
    Public Class LayoutFiglio
        Public Property IdLayout As Integer

        Public Property IdControllo As String = String.Empty
        Public Property Layout1 As Byte()
    End Class
End Namespace
