Namespace Data
''' <summary>
''' Classe statica di supporto per le conversioni tra dati dei vari layer.
''' </summary>
Public Class ConvertHelper

    ''' <summary>
    ''' Returned by DateToCrescent when there is no date, and read back as Nothing by
    ''' CrescentToDate.
    ''' </summary>
    Public Const CRESCENT_NULL_DATE As String = "032767"

    ''' <summary>
    ''' Restituisce una stringa vuota se il valore passato è DBNull, altrimenti il parametro stesso.
    ''' </summary>
    Public Shared Function DbNullToBlank(input) As Object
        ' Only DBNull becomes an empty string; Nothing and every other value are returned
        ' unchanged.
        If IsDBNull(input) Then
            Return ""
        Else
            Return input
        End If
    End Function

    ''' <summary>
    ''' Restituisce zero se il valore passato è DBNull, altrimenti il parametro stesso.
    ''' </summary>
    Public Shared Function DbNullToZero(input) As Object
        ' Only DBNull becomes 0, boxed as an Integer; Nothing is returned unchanged.
        If IsDBNull(input) Then
            Return 0
        Else
            Return input
        End If
    End Function

    ''' <summary>
    ''' Converte una stringa ammettendo 'N' or 'S' in un Boolean.
    ''' </summary>
    Public Shared Function StringToBool(s As String) As Boolean
        ' Only "S" or "s" gives True; "N", an empty string, Nothing and any other text all give
        ' False.
        If String.Equals(s, "S", StringComparison.OrdinalIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converte un Boolean in una stringa 'N' or 'S'.
    ''' </summary>
    Public Shared Function BoolToString(b As Boolean) As String
        If b Then
            Return "S"
        Else
            Return "N"
        End If
    End Function

    ''' <summary>
    ''' Converte un intero (1 o 0) in un Boolean.
    ''' </summary>
    Public Shared Function IntToBool(value As Integer) As Boolean
        ' Only 1 is True; 0, negatives and any other number are False.
        If value = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converte un Boolean in un intero (1 o 0).
    ''' </summary>
    Public Shared Function BoolToInt(value As Boolean) As Integer
        If value Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Converte un intero (1 o 0) in un nullable Boolean.
    ''' </summary>
    Public Shared Function IntToNullableBool(value As Integer) As Boolean?
        ' Any negative value means no value, so the -1 from NullableBoolToInt reads back as
        ' Nothing. Values of 2 or more give False.
        If value < 0 Then
            Return Nothing
        ElseIf value = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converte un nullable Boolean in un intero (-1, 1 o 0).
    ''' </summary>
    Public Shared Function NullableBoolToInt(value As Boolean?) As Integer
        If Not value.HasValue Then
            Return -1
        ElseIf value.Value Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Restituisce un intero (-1 se il parametro è null).
    ''' </summary>
    Public Shared Function IdNullableToInteger(id As Integer?) As Integer
        ' -1 stands for no id and pairs with IntegerToIdNullable, so a real id of -1 would read
        ' back as Nothing.
        If id.HasValue Then Return id.Value Else Return -1
    End Function

    ''' <summary>
    ''' Restituisce un intero null se il parametro è -1.
    ''' </summary>
    Public Shared Function IntegerToIdNullable(id As Integer) As Integer?
        ' Only -1 becomes Nothing; 0 and other negatives stay as values, unlike
        ' NullIfLessThanEqualZero.
        If id = -1 Then Return Nothing Else Return id
    End Function

    ''' <summary>
    ''' Se il parametro 'intero' è minore o uguale a zero, restituisci null, altrimenti il parametro.
    ''' </summary>
    Public Shared Function NullIfLessThanEqualZero(intero As Integer) As Integer?
        If intero <= 0 Then Return Nothing Else Return intero
    End Function

#Region "Gestione data crescent"

    ''' <summary>
    ''' Converte le date e le ore dalla rappresentazione di crescent nella più vicina rappresentazione in .Net.
    ''' </summary>
    Public Shared Function CrescentToDateTime(data As String, ora As String) As Date?
        Dim byDate As Date? = ConvertHelper.CrescentToDate(data)
        ' The time is read only when ora is exactly four characters HHmm, e.g. "1430" gives
        ' 14:30:00. With any other length the date keeps midnight. Seconds are always 0.
        If byDate.HasValue AndAlso ora.Length = 4 Then
            byDate = New Date(byDate.Value.Year, byDate.Value.Month, byDate.Value.Day, CInt((ora.Substring(0, 2))), CInt((ora.Substring(2, 2))), 0)
        End If
        Return byDate
    End Function

    ''' <summary>
    ''' Conversione della rappresentazione del formato data in crescent, in una data nativa.
    ''' </summary>
    ''' <param name="value">Giorni passati a partire dal 32/12/1979 (nel caso di valori minori di 1 il segno precisa l'ordine delle date)</param>
    Public Shared Function CrescentToDate(value As String) As Date?
        ' The first character is the sign and the rest is the day count from this base: "100001"
        ' is 1/1/1980, "000001" is 30/12/1979, "000000" is the base itself. Nothing compares equal
        ' to an empty string below, so it reaches IsNullOrWhiteSpace instead of throwing.
        Dim baseDate As New Date(1979, 12, 31)
        'La data più bassa in valore assoluto viene codificata con la settimana di null date, ovvero ("03" + "2767") e rappresenta il 32/dic/1979.
        If value = ConvertHelper.CRESCENT_NULL_DATE OrElse String.IsNullOrWhiteSpace(value) OrElse Not IsNumeric(value) Then
            Return Nothing
        Else
            ' A first character other than 1 or 0 leaves days at 0, so such a value decodes to the
            ' base date.
            Dim days As Integer = 0
            If value.StartsWith("1") Then days = CInt(value.Substring(1))
            If value.StartsWith("0") Then days = -CInt(value.Substring(1))
            Return baseDate.AddDays(days).Date
        End If
    End Function

    Public Shared Function CrescentToDate2(value As String) As Date
        Dim d As Date? = ConvertHelper.CrescentToDate(value)
        ' Nothing for a Date is 1/1/0001, so a missing value or the null marker becomes that date
        ' instead of a nullable.
        If Not d.HasValue Then Return Nothing
        Return d.Value
    End Function

    ''' <summary>
    ''' Conversione di una data nativa nella rappresentazione formato data in crescent.
    ''' </summary>
    ''' <returns>Giorni passati a partire dal 32/12/1979 (nel caso di valori negativi il segno precisa l'ordine delle date)</returns>
    Public Shared Function DateToCrescent(data As Date?) As String
        Dim baseDate As New Date(1979, 12, 31)
        'La data più bassa in valore assoluto viene codificata con la settimana di null date, ovvero ("03" + "2767") e rappresenta il 31/dic/1979.
        If Not data.HasValue OrElse data.Value = Nothing Then
            Return ConvertHelper.CRESCENT_NULL_DATE
        Else
            Dim b2 As Date = data.Value
            Dim giorni As Long
            giorni = DateDiff(DateInterval.Day, baseDate, b2)
            Dim s As String
            ' The day count is padded to five digits, and longer counts keep all their digits:
            ' 1/1/1980 gives 1, then "00001", then "100001".
            s = Math.Abs(giorni).ToString("00000")
            ' Zero days gets the "0" prefix; CrescentToDate reads "000000" back as the base date
            ' either way.
            If (giorni > 0) Then s = "1" & s Else s = "0" & s
            Return s
        End If
    End Function

    ''' <summary>
    ''' Conversione di una data di Pervasive PSQL in data nullable.
    ''' Se il valore è nullo o la data più bassa possibile in PSQL, restituisce insieme nullable vuoto.
    ''' </summary>
    ''' <param name="input">Data che può essere null o 31/12/9999 o 0</param>
    Public Shared Function BtrieveNullDateToNullableDate(input) As Date?
        ' Only 31/12/9999 at exactly midnight becomes Nothing; every other date, including
        ' 1/1/0001, is returned.
        If input Is Nothing OrElse IsDBNull(input) Then Return Nothing
        Dim d As Date = CDate(input)
        If d = New Date(9999, 12, 31) Then Return Nothing Else Return d
    End Function

#End Region

#Region "DBNull/Nullable"

    ''' <summary>
    ''' Converte un DBNull in data Nullable.
    ''' </summary>
    ''' <param name="input">Valore che può essere Null o una data.</param>
    Public Shared Function DbNullToNullableDate(input) As Date?
        If IsDBNull(input) Then Return Nothing Else Return CDate(input)
    End Function

    ''' <summary>
    ''' Converte un Nullable(Of DateTime) in DBNull.Value o in un data valida.
    ''' </summary>
    Public Shared Function NullableDateToDbNull(value As Date?)
        ' With no declared return type the result is an Object holding either the Date or
        ' DBNull.Value, ready to be used as a parameter value.
        If value.HasValue Then Return value.Value Else Return DBNull.Value
    End Function

    ''' <summary>
    ''' Converte un DBNull in decimale Nullable.
    ''' </summary>
    ''' <param name="input">Valore che può essere Null o un decimale.</param>
    Public Shared Function DbNullToNullableDecimal(input) As Decimal?
        If IsDBNull(input) Then Return Nothing Else Return CDec(input)
    End Function

    ''' <summary>
    ''' Converte un Nullable(Of Decimal) in DBNull.Value o in un valore decimale valido.
    ''' </summary>
    Public Shared Function NullableDecimalToDbNull(value As Decimal?)
        If value.HasValue Then Return value.Value Else Return DBNull.Value
    End Function

    ''' <summary>
    ''' Converte un DBNull in intero Nullable.
    ''' </summary>
    ''' <param name="input">Valore che può essere Null o un intero.</param>
    Public Shared Function DbNullToNullableInteger(input) As Integer?
        If IsDBNull(input) Then Return Nothing Else Return CInt(input)
    End Function

    ''' <summary>
    ''' Converte un Nullable(Of Integer) in DBNull.Value o in un valore Integer valido.
    ''' </summary>
    Public Shared Function NullableIntegerToDbNull(value As Integer?)
        If value.HasValue Then Return value.Value Else Return DBNull.Value
    End Function

    ''' <summary>
    ''' Converte un DBNull in intero Nullable Long.
    ''' </summary>
    ''' <param name="input">Valore che può essere Null o un long.</param>
    Public Shared Function DbNullToNullableLong(input) As Long?
        If IsDBNull(input) Then Return Nothing Else Return CLng(input)
    End Function

    ''' <summary>
    ''' Converte un Nullable(Of Long) in DBNull.Value o in un valore Long valido.
    ''' </summary>
    Public Shared Function NullableLongToDbNull(value As Long?)
        If value.HasValue Then Return value.Value Else Return DBNull.Value
    End Function

    ''' <summary>
    ''' Converte un oggetto Date in un oggetto DateTime?, impostando a null eventuali date che avrebbero significato vuoto.
    ''' </summary>
    ''' <param name="value">Data da convertire. Se è vuota viene restituito Nothing. Altrimenti viene restituito value.</param>
    Public Shared Function DateToNullable(value As DateTime) As DateTime?
        ' Nothing for a Date is 1/1/0001, so only that exact value becomes null.
        If value = Nothing Then
            Return Nothing
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Converte un Date? in Date, restituendo una data vuota (Nothing) se il parametro in input non ha valorizzato Value.
    ''' </summary>
    Public Shared Function NullableToDate(value As DateTime?) As DateTime
        If value.HasValue Then
            Return value.Value
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Nothing"

    ''' <summary>
    ''' Converte un oggetto Nothing in stringa vuota.
    ''' </summary>
    Public Shared Function NothingToBlank(input) As Object
        If input Is Nothing Then Return "" Else Return input
    End Function

#End Region

    ''' <summary>
    ''' Nothing and DBNull are returned as they are, so a null parameter stays null. CDate yields a
    ''' Date, so the next call goes to the Date overload and not back here.
    ''' </summary>
    Friend Shared Function TruncateDateTimeAfterMilliseconds(input) As Object
        'Evita che una data con ore minuti e secondi ma con i millisecondi sia considerata diversa
        If input Is Nothing OrElse IsDBNull(input) Then
            Return input
        End If
        Return TruncateDateTimeAfterMilliseconds(CDate(input))
    End Function

    Public Shared Function TruncateDateTimeAfterMilliseconds(input As Date) As Date
        ' Removes only the ticks below one whole millisecond: 12:00:00.1234567 becomes
        ' 12:00:00.123.
        Return input.AddTicks(-(input.Ticks Mod TimeSpan.TicksPerMillisecond))
    End Function

#Region "Time"

    ''' <summary>
    ''' Se il database restituisce un valore nullo o un oggetto di tipo Timespan, lo converte in un oggetto Date? impostando la data del 1/1/1.
    ''' </summary>
    Public Shared Function PsqlTimeToNullableDate(time) As Date?
        ' Both DateTime and TimeSpan land on 1/1/0001 with whole seconds. A TimeSpan keeps only
        ' its Hours (0-23), so whole days are dropped. Any other type falls through and returns
        ' Nothing.
        If IsDBNull(time) Then
            Return Nothing
        ElseIf TypeOf time Is DateTime Then
            Dim ts As DateTime = CDate(time)
            Return New DateTime(1, 1, 1, ts.Hour, ts.Minute, ts.Second)
        ElseIf TypeOf time Is TimeSpan Then
            Dim ts As TimeSpan = DirectCast(time, TimeSpan)
            Return New DateTime(1, 1, 1, ts.Hours, ts.Minutes, ts.Seconds)
        End If
    End Function

    ''' <summary>
    ''' Se value è nullo converte in DBNullValue.
    ''' Se è uno TimeSpan lo restituisce inalterato.
    ''' Se invece è un oggetto Date estrae la parte temporale e restituisce un TimeSpan.
    ''' </summary>
    Public Shared Function NullableDateToPsqlTime(value As Date?)
        ' The date part is discarded, and the time of day, milliseconds included, is passed as a
        ' TimeSpan.
        If Not value.HasValue Then Return DBNull.Value Else Return value.Value.TimeOfDay
    End Function

#End Region

End Class
End Namespace
