' Runs an action repeatedly until it completes without an exception or the attempt limit is
' reached, sleeping attesaTraTentativi milliseconds after each failure; the last exception is
' rethrown unchanged.
Namespace AppFX.Utils
Public Class TryFor

    Public Shared Sub Execute(ByVal action As Action, ByVal numeroMassimoTentativi As Integer, ByVal attesaTraTentativi As Integer)
        Dim countNumeroTentativi As Integer = 0
        Do
            countNumeroTentativi = countNumeroTentativi + 1
            Try
                action.Invoke()
                Exit Do
            Catch ex As Exception
                ' The count is already 1 on the first attempt, so a limit of 0 or 1 rethrows the
                ' first failure.
                If countNumeroTentativi >= numeroMassimoTentativi Then
                    Throw
                Else
                    System.Threading.Thread.Sleep(attesaTraTentativi)
                End If
            End Try
        Loop
    End Sub

End Class
End Namespace
