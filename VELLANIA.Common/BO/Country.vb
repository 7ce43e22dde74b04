Namespace BO
    Public Class Country

        ''' <summary>
        ''' Starts all three strings as empty instead of Nothing, so an unset instance can be read
        ''' without null checks.
        ''' </summary>
        Public Sub New()
            Code = ""
            Name = ""
            UICCode = ""
        End Sub

        Public Property Code() As String
        Public Property Name() As String
        Public Property UICCode() As String

    End Class
End Namespace
