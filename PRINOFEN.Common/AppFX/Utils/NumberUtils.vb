' Formats numbers as fixed-width text for file output. The result is an optional sign, the integer
' part padded with leading zeros to a set width and, for decimals, the chosen separator followed
' by the fraction padded with trailing zeros. Negative values without a sign, and digits beyond a
' width, raise ApplicationException instead of being truncated or rounded. GetNumberOfDecimals
' counts the decimal places a value actually needs.
Imports System.Globalization

Namespace AppFX.Utils
Public Class NumberUtils

    ''' <summary>
    ''' Ritorna un valore decimale formattato per l'output su file
    ''' </summary>
    ''' <param name="valore">Valore</param>
    ''' <param name="aggiungiSegno">Indica se aggiungere il segno</param>
    ''' <param name="separatoreDecimali">Carattere separatore dei decimali</param>
    ''' <param name="lunghezzaParteIntera">Lunghezza parte intera</param>
    ''' <param name="lunghezzaParteDecimale">Lunghezza parte decimale</param>
    Public Shared Function GetFormattedDecimal(ByVal valore As Decimal, ByVal aggiungiSegno As Boolean, ByVal separatoreDecimali As Char, ByVal lunghezzaParteIntera As Integer, ByVal lunghezzaParteDecimale As Integer) As String

        ' A negative value needs the sign, because the digits are written from its absolute value.
        If valore < 0 AndAlso Not aggiungiSegno Then
            Throw New ApplicationException("Segno non riportato su valore negativo")
        End If

        Dim segno As String

        If (aggiungiSegno) Then
            segno = If(valore < 0, "-", "+")
        Else
            segno = String.Empty
        End If

        Dim vstr As String
        Dim str_i As String
        Dim str_d As String

        ' Invariant "G" always uses "." and keeps the value's scale, so 1.50D gives "1.50" and
        ' counts two decimal places, although 1.5 would fit in one.
        vstr = Math.Abs(valore).ToString("G", CultureInfo.InvariantCulture)

        If (vstr.Contains(".")) Then
            Dim _mysplit As String()

            _mysplit = vstr.Split("."c)
            str_i = _mysplit(0)
            str_d = _mysplit(1)
        Else
            str_i = vstr
            str_d = String.Empty
        End If


        ' Widths are maxima: extra digits throw rather than being cut. The zero before the point
        ' also counts, so 0.5 needs an integer width of at least 1.
        If str_i.Length > lunghezzaParteIntera Then Throw New ApplicationException("Lunghezza parte intera superiore al consentito")
        If str_d.Length > lunghezzaParteDecimale Then Throw New ApplicationException("Lunghezza parte decimale superiore al consentito")

        ' For example, -12.5 with sign, separator "," and widths 5 and 3 gives "-00012,500". The
        ' sign is outside the width, and the separator is written even when the decimal width is
        ' 0, as in "012,".
        vstr = segno & str_i.PadLeft(lunghezzaParteIntera, "0"c) & separatoreDecimali & str_d.PadRight(lunghezzaParteDecimale, "0"c)

        Return vstr


    End Function

    ''' <summary>
    ''' Ritorna un valore intero per l'output su file
    ''' </summary>
    ''' <param name="valore">Valore</param>
    ''' <param name="aggiungiSegno">True/false</param>
    Public Shared Function GetFormattedInteger(ByVal valore As Integer, ByVal aggiungiSegno As Boolean, ByVal lunghezza As Integer) As String

        If valore < 0 AndAlso Not aggiungiSegno Then
            Throw New ApplicationException("Segno non riportato su valore negativo")
        End If

        Dim segno As String

        If (aggiungiSegno) Then
            segno = If(valore < 0, "-", "+")
        Else
            segno = String.Empty
        End If

        Dim vstr As String

        ' Math.Abs throws OverflowException for Integer.MinValue, whose magnitude does not fit in
        ' an Integer.
        vstr = Math.Abs(valore).ToString("G", CultureInfo.InvariantCulture)

        If vstr.Contains(".") Then
            Throw New ApplicationException("La stringa contiene il separatore dei decimali")
        End If

        If vstr.Length > lunghezza Then
            Throw New ApplicationException("Lunghezza superiore al consentito")
        End If

        ' The width excludes the sign: 42 with sign and width 5 gives "+00042".
        vstr = segno & vstr.PadLeft(lunghezza, "0"c)

        Return vstr


    End Function

    Public Shared Function GetFormattedLong(ByVal valore As Long, ByVal aggiungiSegno As Boolean, ByVal lunghezza As Integer) As String
        If valore < 0 AndAlso Not aggiungiSegno Then
            Throw New ApplicationException("Segno non riportato su valore negativo")
        End If

        Dim segno As String

        If (aggiungiSegno) Then
            segno = If(valore < 0, "-", "+")
        Else
            segno = String.Empty
        End If

        Dim vstr As String

        ' As with Integer, Math.Abs throws OverflowException for Long.MinValue.
        vstr = Math.Abs(valore).ToString("G", CultureInfo.InvariantCulture)

        If vstr.Contains(".") Then
            Throw New ApplicationException("La stringa contiene il separatore dei decimali")
        End If

        If vstr.Length > lunghezza Then
            Throw New ApplicationException("Lunghezza superiore al consentito")
        End If

        vstr = segno & vstr.PadLeft(lunghezza, "0"c)

        Return vstr
    End Function

    Public Shared Function GetNumberOfDecimals(ByVal value As Decimal) As Integer
        Dim numberOfDecimals As Integer = 0
        GetNumberOfDecimals(value, numberOfDecimals)
        Return numberOfDecimals
    End Function

    Private Shared Sub GetNumberOfDecimals(ByVal value As Decimal, ByRef numberOfDecimals As Integer)
        ' Rounds to 0, 1, 2 and more places until the rounded value equals the original. Numeric
        ' equality ignores trailing zeros, so 1.250D stops at 2 and 7D at 0. A Decimal has at most
        ' 28 decimal places, so the recursion always ends by then.
        If Math.Round(value, numberOfDecimals) <> value Then
            numberOfDecimals += 1
            GetNumberOfDecimals(value, numberOfDecimals)
        End If
    End Sub

End Class
End Namespace
