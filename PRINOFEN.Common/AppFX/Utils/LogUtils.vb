' Writes timestamped log entries to a file, as an HTML table, as semicolon-separated text or as
' plain lines. Each log class fixes its file path once, in its constructor, from the folder,
' procedure name, database name and a millisecond timestamp. Start writes the header row, Add
' appends one row prefixed with the current time, and HtmlLog.StopLog closes the table. Every call
' opens, writes and closes the file, so no handle is held between calls.
Imports System.Globalization

Namespace AppFX.Utils
Public Class LogUtils

    Private Shared Function GetNomeFileLog(ByVal pathDestinazione As String, ByVal nomeProcedura As String, ByVal nomeDb As String, ByVal estensione As String) As String

        Dim path As String

        ' A blank or Nothing folder falls back to the user's Documents folder. Either way, the
        ' folder must already exist.
        If String.IsNullOrWhiteSpace(pathDestinazione) Then
            path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Else
            path = pathDestinazione
        End If

        If Not IO.Directory.Exists(path) Then
            Throw New ApplicationException("Cartella di destinazione non esistente")
        End If

        ' For example, procedure "Import", database "Main" and extension "csv" give
        ' "IB_Import_Main_", then the 17-digit timestamp, then ".csv". Two logs built in the same
        ' millisecond with the same names share one file.
        Return IO.Path.Combine(path, "IB_" & nomeProcedura & "_" & nomeDb & "_" & GetTimeStamp(True) & "." & estensione)

    End Function

    Private Shared Function GetTimeStamp() As String
        Return GetTimeStamp(False)
    End Function

    Private Shared Function GetTimeStamp(ByVal forFileName As Boolean) As String

        Dim formato As String

        If forFileName Then
            formato = "yyyyMMddHHmmssfff"
        Else
            formato = "yyyy-MM-dd HH:mm:ss.fff"
        End If

        ' Uses local time and the invariant culture, so digits and separators do not follow the
        ' user's regional settings.
        Dim result As String = DateTime.Now.ToString(formato, CultureInfo.InvariantCulture)

        Return result
    End Function

    Public Class HtmlLog

        Private _FullFilePath As String

        Public Sub New(ByVal pathDestinazione As String, ByVal nomeProcedura As String, ByVal nomeDb As String)
            _FullFilePath = GetNomeFileLog(pathDestinazione, nomeProcedura, nomeDb, "html")
        End Sub

        Public Sub Start(ByVal listaCampi As IList(Of String))

            Dim st As String = String.Empty

            st = st & "<!DOCTYPE html>" & vbCrLf
            st = st & "<html>" & vbCrLf
            st = st & "<body>" & vbCrLf

            st = st & "<table>" & vbCrLf

            st = st & "<tr><th>" & "Timestamp" & "</th>" & String.Join("", listaCampi.Select(Function(f) "<th>" & f & "</th>")) & "</tr>" & vbCrLf

            ' WriteAllText replaces any existing file, so calling Start after Add discards the
            ' rows already written.
            IO.File.WriteAllText(_FullFilePath, st)

        End Sub


        Public Sub Add(ByVal listaValori As IList(Of String))

            Dim st As String = "<tr><td>" & GetTimeStamp() & "</td>" & String.Join("", listaValori.Select(Function(f) "<td>" & f & "</td>")) & "</tr>" & vbCrLf

            ' AppendAllText creates the file if it is missing, so calling Add before Start gives
            ' rows with no header or opening tags.
            IO.File.AppendAllText(_FullFilePath, st)

        End Sub

        Public Sub StopLog()

            Dim st As String = vbCrLf & "</table>" & vbCrLf & "</body>"

            IO.File.AppendAllText(_FullFilePath, st)

        End Sub

    End Class

    Public Class CsvLog

        Private _FullFilePath As String

        Public Sub New(ByVal pathDestinazione As String, ByVal nomeProcedura As String, ByVal nomeDb As String)
            _FullFilePath = GetNomeFileLog(pathDestinazione, nomeProcedura, nomeDb, "csv")
        End Sub

        Public Sub Start(ByVal listaCampi As IList(Of String))

            IO.File.WriteAllText(_FullFilePath, "Timestamp" & ";" & String.Join(";", listaCampi) & vbCrLf)

        End Sub


        Public Sub Add(ByVal listaValori As IList(Of String))

            IO.File.AppendAllText(_FullFilePath, GetTimeStamp() & ";" & String.Join(";", listaValori) & vbCrLf)

        End Sub

    End Class

    Public Class TextLog

        Private _FullFilePath As String

        Public Sub New(ByVal pathDestinazione As String, ByVal nomeProcedura As String, ByVal nomeDb As String)
            _FullFilePath = GetNomeFileLog(pathDestinazione, nomeProcedura, nomeDb, "txt")
        End Sub

        ''' <summary>
        ''' This method append to log file a message of info
        ''' </summary>        
        Public Sub Add(ByVal value As String)

            Dim st As String = GetTimeStamp() & ": " & value

            If IO.File.Exists(_FullFilePath) Then
                ' The line break goes before each entry after the first, so the file never ends
                ' with a trailing newline.
                st = vbCrLf & st
            End If

            IO.File.AppendAllText(_FullFilePath, st)

        End Sub

    End Class

End Class
End Namespace
