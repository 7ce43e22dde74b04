' Wraps an Entity Framework validation exception so that Message lists, one line each, every
' failing property with the entity's current value and the error text. The wrapped exception is
' stored as the inner exception and is read back each time Message is requested.
Imports System.Data.Entity.Validation
Imports System.Text

Namespace Data.EntityFramework
Public Class FormattedDbEntityValidationException
    Inherits DbEntityValidationException

    Public Sub New(ByVal innerException As DbEntityValidationException)
        MyBase.New(Nothing, innerException)
    End Sub

    Public Overrides ReadOnly Property Message As String
        Get
            ' If the inner exception is not a validation exception, for example when Nothing was
            ' passed in, the base message is returned.
            Dim exception = TryCast(Me.InnerException, DbEntityValidationException)
            If exception Is Nothing Then
                Return MyBase.Message
            End If

            Dim sb As New StringBuilder()
            sb.AppendLine()
            sb.AppendLine()

            For Each vresults In exception.EntityValidationErrors
                For Each verror In vresults.ValidationErrors
                    sb.AppendLine(String.Format("- Property: ""{0}"", Value: ""{1}"", Error: ""{2}""", verror.PropertyName, vresults.Entry.CurrentValues.GetValue(Of Object)(verror.PropertyName), verror.ErrorMessage))
                Next
            Next

            sb.AppendLine()
            Return sb.ToString()
        End Get
    End Property
End Class
End Namespace
