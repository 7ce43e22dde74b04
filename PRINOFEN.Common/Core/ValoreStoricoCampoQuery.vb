' Criteria for looking up historical field values: an optional id, a date range, a value at a date
' or inside an interval, plus table, group and key. The nested interval's end date is nullable.
Namespace Core
    Public Class ValoreStoricoCampoQuery
        Public Id As Integer?
        Public DaData As Date?
        Public AData As Date?

        Public ValoreInData As Date?
        Public ValoreInIntervallo As IntervalloDate
        Public NomeTabella As String

        Public NomeGruppo As String
        Public Chiave As String


        Public Class IntervalloDate
            Public DaData As Date
            Public AData As Date?
        End Class
    End Class
End Namespace
