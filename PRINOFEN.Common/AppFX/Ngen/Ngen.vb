' Starts ngen.exe from the running runtime's folder to install the given assembly's native image
' silently, without a window and without waiting for it to finish.
Imports System.Runtime.InteropServices

Namespace AppFX.Ngen
    Public Class Ngen

        Public Shared Sub Install(assembly As String)

            Dim ngenpath As String = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory() +
                        "ngen.exe"
            ' The path is quoted so names with spaces stay one argument; the process is not
            ' awaited, so the call returns before the install completes.
            Process.Start(New ProcessStartInfo() With {
                          .FileName = ngenpath,
                          .Arguments = "INSTALL """ + assembly + """ /nologo /silent",
                          .CreateNoWindow = True,
                          .UseShellExecute = False})
        End Sub

    End Class
End Namespace
