' Reads single worksheet cells, with the row as a number and the column given as text. A blank
' column name or any error from the Excel call yields an empty string instead of an exception.
Imports NetOffice.ExcelApi

Namespace AppFX.Office

    Public Class ExcelHelper

        Public Shared Function GetCellValue(worksheet As Worksheet, riga As Integer, colonna As String) As String
            Dim valore As String = String.Empty

            If Not String.IsNullOrWhiteSpace(colonna) Then
                Try
                    ' Value is the cell's raw content converted to String, not the displayed text.
                    valore = worksheet.Cells(riga, colonna).Value
                Catch
                End Try
            End If

            Return valore
        End Function
        Public Shared Function GetCellValueAsText(worksheet As Worksheet, riga As Integer, colonna As String) As String
            Dim valore As String = String.Empty

            If Not String.IsNullOrWhiteSpace(colonna) Then
                Try
                    ' Text is the string as Excel shows it, with number formatting applied.
                    valore = worksheet.Cells(riga, colonna).Text
                Catch
                End Try
            End If

            Return valore
        End Function
        Public Shared Function GetCellValueAsDecimal(worksheet As Worksheet, riga As Integer, colonna As String) As [Nullable](Of Decimal)
            Dim valore As String = GetCellValue(worksheet, riga, colonna)

            ' Uses the raw value. A cell holding 12,5 or 12.5 parses by the current culture; an
            ' empty or non-numeric cell gives Nothing.
            If IsNumeric(valore) Then
                Return Decimal.Parse(valore)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
