Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.IO
Imports System.Security.Principal

Namespace AppFX.Utils
Public Class WindowsUserUtils

    Public Shared Function IsUtenteCorrenteWindowsAmministratore() As Boolean

        'Controllo se utente loggato ä un utente windows amministratore
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal As WindowsPrincipal = New WindowsPrincipal(identity)
        ' IsInRole checks the token as it stands, so under UAC an administrator running a
        ' non-elevated process gets False.
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)

    End Function

    Public Shared Function VerificaCredenzialiUtenteWindows(ByVal dominioUserIdLogin As String,
                                                            ByVal passwordLogin As String) As Boolean

        Dim splittedLogin = dominioUserIdLogin.Split("\")
        Dim dominio As String = String.Empty
        Dim userId As String = String.Empty

        If splittedLogin.Count() <= 2 Then
            If splittedLogin.Count() = 1 Then
                userId = splittedLogin(0)
            ElseIf splittedLogin.Count() = 2 Then
                dominio = splittedLogin(0)
                userId = splittedLogin(1)
            End If
        End If

        Try

            Dim pc As PrincipalContext
            ' No domain part means a local account, checked against the machine's own account
            ' store.
            If String.IsNullOrWhiteSpace(dominio) Then
                pc = New PrincipalContext(ContextType.Machine)
            Else
                Dim isDomainInterno As Boolean

                Try
                    'Check se sono connesso on un dominio interno ad Active Directory
                    System.DirectoryServices.ActiveDirectory.Domain.GetComputerDomain()
                    isDomainInterno = True
                Catch ex As Exception
                    'Se sono quÖ non ä un dominio interno ad Active Directory
                    isDomainInterno = False
                End Try

                If isDomainInterno Then
                    pc = New PrincipalContext(ContextType.Domain, dominio)
                Else
                    Return False
                End If
            End If

            'Verifica credenziali
            Using pc
                ' Any failure, such as an unreachable domain, lands in the outer Catch and returns
                ' False, so callers can't tell wrong credentials from an error.
                If pc.ValidateCredentials(userId, passwordLogin) Then
                    Return True
                Else
                    Return False
                End If
            End Using

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function RunProcessAsAdmin(ByVal fileName As String,
                                             ByVal arguments As String,
                                             ByVal workingDirectory As String,
                                             ByVal waitForExitMilliseconds As Integer?,
                                             ByVal utenteDominioAdminUserId As String,
                                             ByVal utenteDominioAdminPassword As String) As Integer

        ' Each path either sets exitCode from the process or throws; if waitForExitMilliseconds
        ' elapses before the process ends, reading ExitCode throws and the error is rethrown
        ' wrapped.
        Dim exitCode As Integer = -1
        Dim usaAsUserConCredenzialiIpotizzate As Boolean

        'Verifica se le credenziali ipotizzate sono valide
        usaAsUserConCredenzialiIpotizzate = VerificaCredenzialiUtenteWindows(utenteDominioAdminUserId, utenteDominioAdminPassword)

        If usaAsUserConCredenzialiIpotizzate Then

            'Credenziali corrette, posso pensare ad avviare l' eseguibile con asUseradmin con credenziali ipotizzate 

            Dim amministratore As String = String.Empty
            Dim dominio As String = String.Empty

            ' Same split as in the validation: "DOM\admin" fills Domain and UserName, a name
            ' without a backslash leaves Domain empty.
            Dim splittedLogin As String() = utenteDominioAdminUserId.Split("\")
            If splittedLogin.Length > 1 Then
                dominio = splittedLogin(0)
                amministratore = splittedLogin(1)
            Else
                'Se il dominio non e' specificato
                'NON E' DETTO CHE PASSANDO DOMINIO VUOTO POI FUNZIONI!
                amministratore = utenteDominioAdminUserId
            End If

            Dim securePassword As New System.Security.SecureString
            ' ProcessStartInfo.Password accepts only a SecureString, so the plain password is
            ' copied into one character by character.
            For Each ch As Char In utenteDominioAdminPassword
                securePassword.AppendChar(ch)
            Next

            Dim ProcStartInfo As New ProcessStartInfo()
            ' Starting a process with UserName and Password requires UseShellExecute False;
            ' Process.Start throws otherwise.
            ProcStartInfo.UseShellExecute = False
            ProcStartInfo.FileName = fileName
            ProcStartInfo.Arguments = arguments
            ProcStartInfo.WorkingDirectory = workingDirectory

            ProcStartInfo.CreateNoWindow = True
            ProcStartInfo.WindowStyle = ProcessWindowStyle.Normal
            ProcStartInfo.UseShellExecute = False
            ProcStartInfo.Domain = dominio
            ProcStartInfo.UserName = amministratore
            ProcStartInfo.Password = securePassword
            ProcStartInfo.Verb = "runas"

            Try
                Using p As Process = Process.Start(ProcStartInfo)


                    If waitForExitMilliseconds.HasValue Then
                        p.WaitForExit(waitForExitMilliseconds.Value)
                    Else
                        p.WaitForExit()
                    End If

                    ' A non-zero exit code triggers the second attempt below; 0 is returned as is.
                    exitCode = p.ExitCode
                End Using

                'Se l' eseguibile ha restituito un exitCode <> 0, provo ad eseguirlo esplicitando
                'le credeziali ipotizzate, ma senza verb=runas. Cos“ provo direttamente a lanciare il
                'processo come l' utente ipotizzato
                If exitCode <> 0 Then

                    ' The retry goes through the shell with the runas verb and without user name
                    ' or password, so elevation happens through the Windows prompt; its exit code
                    ' replaces the first one.
                    Dim ProcStartInfo2 As New ProcessStartInfo()
                    ProcStartInfo2.UseShellExecute = True
                    ProcStartInfo2.FileName = fileName
                    ProcStartInfo2.Arguments = arguments
                    ProcStartInfo2.WindowStyle = ProcessWindowStyle.Normal
                    ProcStartInfo2.Verb = "runas"

                    Try
                        Using p2 As Process = Process.Start(ProcStartInfo2)

                            If waitForExitMilliseconds.HasValue Then
                                p2.WaitForExit(waitForExitMilliseconds.Value)
                            Else
                                p2.WaitForExit()
                            End If

                            exitCode = p2.ExitCode
                        End Using

                    Catch ex As Exception
                        ' This exception is caught again by the outer Catch and wrapped a second
                        ' time; both messages carry the first start info's file name and
                        ' arguments.
                        Throw New Exception("RunAsAdmin error start process with ProcStartInfo " & vbCrLf & ProcStartInfo.FileName & vbCrLf & ProcStartInfo.Arguments & vbCrLf & ex.ToString)
                    End Try

                End If

            Catch ex As Exception
                Throw New Exception("RunAsAdmin error start process with ProcStartInfo " & vbCrLf & ProcStartInfo.FileName & vbCrLf & ProcStartInfo.Arguments & vbCrLf & ex.ToString)
            End Try


            Return exitCode


        Else

            'Se le credenziali non sono valide, non ha senso dare la password di admin, ma chiediamo
            'esplicitamente l'uac elevato
            'Credenziali ipotizzate non valide, quindi eseguo il processo in attesa di inputo esplicito del'amministratore 
            'Vedri Win10 'Utente e User Account Control'

            Dim ProcStartInfo As New ProcessStartInfo()
            ' Shell execution with runas makes Windows ask for elevation; if the prompt is refused
            ' Process.Start throws and the error is wrapped below.
            ProcStartInfo.UseShellExecute = True
            ProcStartInfo.FileName = fileName
            ProcStartInfo.Arguments = arguments
            ProcStartInfo.WindowStyle = ProcessWindowStyle.Normal
            'Codice automatico che che fa partire il processo in modalitÅ amministratore
            ProcStartInfo.Verb = "runas"

            Try

                Using p As Process = Process.Start(ProcStartInfo)

                    If waitForExitMilliseconds.HasValue Then
                        p.WaitForExit(waitForExitMilliseconds.Value)
                    Else
                        p.WaitForExit()
                    End If

                    exitCode = p.ExitCode
                End Using

            Catch ex As Exception
                Throw New Exception("RunAsAdmin error start process with ProcStartInfo " & vbCrLf & ProcStartInfo.FileName & vbCrLf & ProcStartInfo.Arguments & vbCrLf & ex.ToString)
            End Try

            Return exitCode

        End If

    End Function


End Class
End Namespace
