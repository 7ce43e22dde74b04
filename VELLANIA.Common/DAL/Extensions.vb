Namespace DAL
Public Module Extensions

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(str As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal. The enclosing
        ' quotes are not added, so callers write them, as AddonsDM does.
        Return str.Replace("'", "''")
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(input As Double) As String
        ' ToString follows the current culture, so under a comma-decimal culture 3,5 becomes 3.5
        ' here.
        Return input.ToString.Replace(",", ".")
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(input As Decimal) As String
        Return input.ToString.Replace(",", ".")
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(input As Date) As String
        ' Gives the date unquoted as yyyyMMdd. The Date? overload adds the quotes.
        Return input.ToString("yyyyMMdd")
    End Function

    '''<summary>Gestisce il null.</summary>
    <Runtime.CompilerServices.Extension>
    Public Function ToSqlManageDbNull(input As Date) As String
        ' Wrapping the value lets the Date? overload apply AddOn.DateIsNull and emit NULL where
        ' that check matches.
        Return ToSql(New Date?(input))
    End Function

    ''' <summary>Converte nei formati SQL-Server e Oracle.</summary>
    <Runtime.CompilerServices.Extension>
    Public Function ToSql(input As Date?) As String
        Dim res As String
        If AddOn.DateIsNull(input) Then
            res = "NULL"
        Else
            ' Only real dates are quoted. NULL stays unquoted so the database reads it as a null
            ' and not as text.
            res = "'" & input.Value.ToString("yyyyMMdd") & "'"
        End If
        Return res
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(input As Integer?) As String
        Dim res As String
        If input.HasValue Then
            ' The value is converted implicitly to text. An empty value gives NULL unquoted.
            res = input.Value
        Else
            res = "NULL"
        End If

        Return res
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSqlAsInt(value As Boolean) As Integer
        ' Gives 1 or 0 as a number, while ToSql(Boolean) gives the text Y or N.
        If value Then
            Return 1
        Else
            Return 0
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSql(value As Boolean) As String
        If value = False Then
            Return "N"
        Else
            Return "Y"
        End If
    End Function

    ''' <summary>A date as the client shows it in a field (AddOn.StringToDate).</summary>
    <Runtime.CompilerServices.Extension>
    Public Function StringToDate(s As String) As Date
        Return AddOn.StringToDate(s)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function StringToNullableDate(s As String) As Date?
        Return AddOn.StringToNullableDate(s)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ReplaceSquareBracketsToDoubleQuotes(str As String) As String
        ' Every bracket is replaced, including any inside string literals, so [OCRD] becomes
        ' "OCRD".
        Return str.Replace("[", """").Replace("]", """")
    End Function

End Module

End Namespace
