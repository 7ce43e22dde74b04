' An ApplicationException that also carries the SQL text that was running when the inner exception
' occurred, readable through UltimoSql.
Namespace DAL
Public Class LastSqlException
    Inherits ApplicationException

    Private _UltimoSql As String = ""

    Public ReadOnly Property UltimoSql As String
        Get
            Return _UltimoSql
        End Get
    End Property

    Public Sub New(message As String, innerException As Exception, UltimoSql As String)
        MyBase.New(message, innerException)
        _UltimoSql = UltimoSql
    End Sub

End Class
End Namespace
