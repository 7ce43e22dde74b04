Namespace Data.SqlServer
Public Class ContextBase
    Private Shared _ConnectionString As String = ""

    ''' <summary>
    ''' Must run before Session.Open; each new connection reads this value.
    ''' </summary>
    Public Shared Sub Initialize(ByVal connectionString As String)
        _ConnectionString = connectionString
    End Sub

    Public Shared ReadOnly Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
    End Property
End Class
End Namespace
