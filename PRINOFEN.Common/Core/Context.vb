' Holds the process-wide system language code. InizializzaLinguaSistema sets it, and
' CampoTraducibile reads it within the assembly to decide when the default text applies.
Namespace Core
    Public Class Context
        Private Shared _CodiceLinguaSistema As String = ""

        Public Shared Sub InizializzaLinguaSistema(codiceLingua As String)
            _CodiceLinguaSistema = codiceLingua
        End Sub

        Friend Shared ReadOnly Property CodiceLinguaSistema As String
            Get
                Return _CodiceLinguaSistema
            End Get
        End Property
    End Class
End Namespace
