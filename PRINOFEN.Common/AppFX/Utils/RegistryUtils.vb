' Reads the installed version of a program, currently only EnProgram.PsqlClient, from
' HKEY_LOCAL_MACHINE. GetDisplayVersion32o64Bit opens the 32-bit registry view first and opens the
' 64-bit view only when that gives a blank result. GetDisplayVersion looks in an install-info key
' and then in the Windows Uninstall key and returns the first version it finds, or an empty
' string.
Imports Microsoft.Win32

Namespace AppFX.Utils
Public Class RegistryUtils

    Public Enum EnProgram
        None
        PsqlClient
    End Enum

    Public Shared Function GetDisplayVersion32o64Bit(programName As EnProgram) As String

        Dim risultato As String = String.Empty

        'Cerco nello hive 32 bit
        Using baseKey32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            ' Exceptions GetDisplayVersion throws for None or an unhandled value pass through here
            ' uncaught.
            risultato = GetDisplayVersion(baseKey32, programName)
        End Using

        'Se nn ä trovato
        If String.IsNullOrWhiteSpace(risultato) Then
            'Lo cerco nello hive 64 bit
            Using baseKey64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                risultato = GetDisplayVersion(baseKey64, programName)
            End Using
        End If

        Return risultato

    End Function

    ''' <summary>
    ''' Works on whichever view the caller opened and returns at the first matching subkey, so the
    ''' Uninstall key is read only when the install-info key is missing or has no subkey with a
    ''' matching prefix.
    ''' </summary>
    Private Shared Function GetDisplayVersion(localMachineKey As RegistryKey, programName As EnProgram) As String

        Dim percorsoChiave As String
        Dim programKey As Microsoft.Win32.RegistryKey
        Dim subKeyProgrammaTrovata As String

        Select Case programName

            Case EnProgram.None
                Throw New ApplicationException("Programma non dichiarato")

            Case EnProgram.PsqlClient

                'Nel Pervasive 14 e nel Zen17
                'Cerco HKEY_LOCAL_MACHINE\SOFTWARE\Actian\Zen\InstallInfo\...
                'Tipo client: [HKEY_LOCAL_MACHINE\SOFTWARE\Actian\Zen\InstallInfo\Workstation 17.10.0.1824]
                'Tipo client: [HKEY_LOCAL_MACHINE\SOFTWARE\Actian\Zen\InstallInfo\Server 17.10.0.1824]

                percorsoChiave = "SOFTWARE\Actian\Zen\InstallInfo"
                ' OpenSubKey returns Nothing for a missing key, which is why the Using block tests
                ' programKey before touching it.
                programKey = localMachineKey.OpenSubKey(percorsoChiave)

                Using programKey
                    If programKey IsNot Nothing Then

                        'Note: 'Client 18.0.0.1349' non e' nelle InstallInfo, c'e solo in Uninstall

                        Dim keys = programKey.GetSubKeyNames()

                        ' Only the first subkey starting with one of the prefixes is used, in the
                        ' order GetSubKeyNames returns them; StartsWith here is case-sensitive.
                        subKeyProgrammaTrovata = keys.Where(Function(n) n.StartsWith("Server") OrElse n.StartsWith("Workstation") OrElse n.StartsWith("Client")).FirstOrDefault()

                        If Not String.IsNullOrWhiteSpace(subKeyProgrammaTrovata) Then
                            Using subKey = programKey.OpenSubKey(subKeyProgrammaTrovata)
                                ' A missing ProductVersion value yields an empty string, returned
                                ' at once without trying the Uninstall key.
                                Return subKey.GetValue("ProductVersion", String.Empty).ToString()
                            End Using
                        End If

                    End If
                End Using

                'PER Windows 10 2018 se ä stato installato con Microsoft InstallSheild d' Actian
                'Cerco in 
                'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall
                'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\Products
                'Tipo client: [HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Client PSQL 18]
                percorsoChiave = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
                programKey = localMachineKey.OpenSubKey(percorsoChiave)

                Using programKey
                    If programKey IsNot Nothing Then

                        Dim keys = programKey.GetSubKeyNames()

                        ' Any Uninstall entry whose name begins with one of these prefixes
                        ' matches, and the first in enumeration order wins.
                        subKeyProgrammaTrovata = keys.Where(Function(n) n.StartsWith("Actian PSQL") OrElse n.StartsWith("Pervasive PSQL") OrElse n.StartsWith("Client")).FirstOrDefault()

                        If Not String.IsNullOrWhiteSpace(subKeyProgrammaTrovata) Then
                            Using subKey = programKey.OpenSubKey(subKeyProgrammaTrovata)
                                Return subKey.GetValue("DisplayVersion", String.Empty).ToString()
                            End Using
                        End If

                    End If
                End Using

                ' Reached when neither key gives a match; the caller reads this blank result as
                ' not found and tries the other view.
                Return String.Empty

            Case Else

                Throw New NotImplementedException("Programma non gestito")

        End Select

    End Function

End Class
End Namespace
