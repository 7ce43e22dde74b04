' Creates uniquely named folders and file paths under the user's temp directory and fills them
' with the given bytes or a copied file. Names come from Path.GetRandomFileName and are drawn
' again while an entry at that path already exists. Nothing here deletes what is created.
Namespace AppFX.Utils
Public Class FileSystemUtils

    Public Shared Function CreaFileInCartellaAppoggio(ByVal files As Dictionary(Of String, Byte())) As String

        Dim cartellaAppoggio As String = CreaCartellaAppoggio()

        For Each kvp As KeyValuePair(Of String, Byte()) In files
            ' Each key is used as a file name inside the new folder; an existing file with that
            ' name is overwritten.
            System.IO.File.WriteAllBytes(System.IO.Path.Combine(cartellaAppoggio, kvp.Key), kvp.Value)
        Next

        Return cartellaAppoggio

    End Function

    Public Shared Function CreaCartellaAppoggio() As String

        Dim newPath As String

        Do

            ' A new name is drawn only when a folder with that path already exists.
            newPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())

        Loop While (System.IO.Directory.Exists(newPath))

        System.IO.Directory.CreateDirectory(newPath)

        Return newPath

    End Function

    Public Shared Function CreaFileInCartellaTemporanea(ByVal data As Byte(), ByVal estensione As String) As String

        Dim nome As String = CreaNomeFilePerCartellaTemporanea(estensione)

        IO.File.WriteAllBytes(nome, data)

        Return nome

    End Function

    Public Shared Function CreaNomeFilePerCartellaTemporanea(ByVal estensione As String) As String

        Return CreaNomeFilePerCartellaTemporanea("", estensione)

    End Function

    Public Shared Function CreaNomeFilePerCartellaTemporanea(ByVal prefissoNomeFile As String, ByVal estensione As String) As String

        Dim newPath As String

        Do

            ' The random part already contains a dot, so prefix "log" and extension "pdf" give
            ' "log", then the random name, then ".pdf". Only the path is returned; no file is
            ' created.
            newPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), prefissoNomeFile & System.IO.Path.GetRandomFileName() & "." & estensione)

        Loop While (System.IO.File.Exists(newPath))

        Return newPath

    End Function

    Public Shared Function CopiaFileInCartellaTemporanea(ByVal percorsoCompletoFileOrigine As String) As String

        If IO.File.Exists(percorsoCompletoFileOrigine) Then

            ' The extension is passed without its dot, e.g. "report.xlsx" gives "xlsx". A source
            ' with no extension yields a name ending in ".".
            Dim destinazione As String = CreaNomeFilePerCartellaTemporanea(IO.Path.GetExtension(percorsoCompletoFileOrigine).TrimStart("."c))

            IO.File.Copy(percorsoCompletoFileOrigine, destinazione)

            Return destinazione

        Else
            Throw New ApplicationException("File di origine inesistente")
        End If

    End Function

End Class
End Namespace
