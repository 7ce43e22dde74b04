Namespace Servizi
''' <summary>
''' Reads the delimited files shown by the CSV viewer and gives the folder of their grid layouts.
''' </summary>
Public Class ServiziCsv

    ''' <summary>
    ''' Raised once per file read through Schema.ini, with one line for each value that could not be converted.
    ''' </summary>
    Public Shared Event ErroreCsvManual(errori As String)

    Shared Sub New()
        AddHandler Data.CsvDM.ErroreCsvManual, Sub(errori) RaiseEvent ErroreCsvManual(errori)
    End Sub

    ''' <summary>
    ''' A file described by a Schema.ini beside it is read by the typed parser, which reports bad values through
    ''' ErroreCsvManual; any other file goes through the text driver. Only the first character of delimiter is used
    ''' by the parser.
    ''' </summary>
    Public Shared Function GetDataFromCsv(fileCsv As String, hdr As Boolean, delimiter As String) As DataTable
        ' Windows paths, as the parser takes them: "C:\in\a.csv" looks for "C:\in\Schema.ini".
        Dim schema As String = fileCsv.Substring(0, fileCsv.LastIndexOf("\"c) + 1) & "Schema.ini"
        If IO.File.Exists(schema) Then
            Return Data.CsvDM.GetCsvmanual(fileCsv, hdr, delimiter(0))
        Else
            Return Data.CsvDM.GetDataFromCsv(fileCsv, hdr, delimiter)
        End If
    End Function

    ''' <summary>
    ''' The layouts of one CSV view live in a folder named by its id under pathLayout: "C:\lay" and "fatt" give "C:\lay\fatt".
    ''' </summary>
    Public Shared Function GetPathLayout(pathLayout As String, id As String) As String
        Return pathLayout.TrimEnd("\"c) & "\" & id
    End Function

End Class
End Namespace
