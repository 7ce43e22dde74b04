Imports System.Globalization

Namespace AppFX.Utils


''' <summary>
''' Classe di utility per la manipolazione delle date
''' </summary>
Public Class DateUtils

    ''' <summary>
    ''' Ritorna la data iniziale della settimana.
    ''' La settimana è compresa tra "lunedi" e "domenica"
    ''' </summary>
    ''' <param name="year">Anno di riferimento</param>
    ''' <param name="weekOfYear">Numero della settimana</param>
    Public Shared Function FirstDateOfWeek(ByVal year As Integer, ByVal weekOfYear As Integer) As Date
        ' Builds the ISO-style week: week 1 is the Monday-to-Sunday week that holds the year's
        ' first Thursday.
        Dim jan1 As Date = New Date(year, 1, 1)
        ' The offset ranges from -2 to 4, so the first Thursday falls between 30 December of the
        ' previous year and 5 January.
        Dim daysOffset As Integer = DayOfWeek.Thursday - jan1.DayOfWeek
        Dim firstThursday As Date = jan1.AddDays(daysOffset)
        Dim firstWeek As Integer = CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(firstThursday, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
        Dim weekNum As Integer = weekOfYear
        ' If that Thursday is in week 1, weekOfYear is counted from it and one week comes off. If
        ' 1 January is a Saturday, the Thursday lands in the previous year's last week, so there
        ' is no subtraction and week 1 starts on Monday 3 January.
        If firstWeek <= 1 Then
            weekNum -= 1
        End If
        ' Moving back 3 days turns the Thursday of the wanted week into its Monday.
        Return firstThursday.AddDays(weekNum * 7).AddDays(-3)
    End Function

    ''' <summary>
    ''' Ritorna la lista dei mesi (nomi) formattati in modalità Proper Case
    ''' </summary>
    Public Shared Function GetElencoMesi() As IEnumerable(Of String)
        Dim result As New List(Of String)
        Dim nome As String
        For mese As Integer = 1 To 12
            nome = GetNomeMese(mese)
            result.Add(nome)
        Next
        Return result
    End Function


    Public Shared Function GetNomeMese(ByVal mese As Integer) As String
        ' Uses the current culture, so the names follow the user's language. A month outside 1 to
        ' 13 throws.
        Dim nome As String = CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(mese)
        nome = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(nome)
        Return nome
    End Function

    ''' <summary>
    ''' Ritorna la prima data del mese passato, a partire dall'anno.
    ''' </summary>
    ''' <param name="anno">Anno di riferimento</param>
    ''' <param name="mese">Numero mese</param>
    Public Shared Function FirstDateOfMonth(ByVal anno As Integer, ByVal mese As Integer) As Date
        Return New Date(anno, mese, 1)
    End Function

    ''' <summary>
    ''' Overload
    ''' </summary>
    ''' <param name="value">Riferimento alla data</param>
    Public Shared Function FirstDateOfMonth(ByVal value As Date) As Date
        Return FirstDateOfMonth(value.Year, value.Month)
    End Function

    ''' <summary>
    ''' Ritorna l'ultima data del mese passato, a partire dall'anno.
    ''' </summary>
    ''' <param name="anno">Anno di riferimento</param>
    ''' <param name="mese">Numero mese</param>
    Public Shared Function LastDateOfMonth(ByVal anno As Integer, ByVal mese As Integer) As Date
        ' DaysInMonth accounts for leap years, so February gives 28 or 29.
        Dim result As Date = New Date(anno, mese, Date.DaysInMonth(anno, mese))
        ' The result is the last millisecond of the month, at 23:59:59.999, so a range that ends
        ' here takes in the whole last day.
        result = result.AddDays(1)
        Return result.AddMilliseconds(-1)
    End Function

    Public Shared Function LastDateOfMonth(ByVal value As Date) As Date
        Return LastDateOfMonth(value.Year, value.Month)
    End Function

    Public Shared Function DoDateRangesOverlap(ByVal firstRangeStartDate As Date, ByVal firstRangeEndDate As Date, ByVal secondRangeStartDate As Date, ByVal secondRangeEndDate As Date) As Boolean
        ' Both ends are inclusive, so ranges that only touch still overlap. Each range must have
        ' its start on or before its end.
        Return firstRangeStartDate <= secondRangeEndDate AndAlso firstRangeEndDate >= secondRangeStartDate
    End Function

End Class
End Namespace
