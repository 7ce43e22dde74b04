' Asks the Pervasive server on a given computer, through a DTOLib2 monitor session, which
' connected clients hold locks on one data file, and returns their user names. GetUtentiLock
' connects, walks every client that has locks and each of its lock-holding handles, keeps those
' whose file name ends with the given folder and file, then disconnects. Failures are reported
' through errori rather than thrown, and the COM session is released through ComUtils.Release
' whenever one was created.
Namespace Data.Pervasive

    Public Class MonitorManager

        ''' <summary>
        ''' Returns the names joined by "|" with no trailing separator, or "" when nothing matches.
        ''' A user appears once per matching handle, so names can repeat. On a connect failure
        ''' errori gets "#" plus the result code and "" is returned.
        ''' </summary>
        Public Function GetUtentiLock(ByVal computerName As String, ByVal nomeCartellaDB As String, ByVal nomeFileKeyTabella As String, ByRef errori As String) As String
            Dim utenti As String = String.Empty
            errori = String.Empty
            Dim monitorSession As DTOLib2.DtoSession = Nothing
            Dim connesso As Boolean = False
            Try
                monitorSession = New DTOLib2.DtoSession
                Dim result As DTOLib2.dtoResult = monitorSession.Connect(computerName, "PSQL_Master", "<MONITOR_PASSWORD>")
                If result <> 0 Then
                    errori &= "#" & CInt(result) & " Monitor - Impossibile connettersi al server. Result = " & result.ToString & vbNewLine
                    Return utenti
                End If
                connesso = True
                For Each utente As DTOLib2.DtoMkdeClient In monitorSession.Monitor.MkdeClients
                    If utente.CurrentLocks > 0 Then
                        For Each h As DTOLib2.DtoMkdeClientHandle In utente.ClientHandles
                            If h.LockType <> DTOLib2.DtoMkdeClientHandle.enMkdeLock.None Then
                                ' Folder and file are joined with exactly one backslash, so
                                ' "D:\DB\" and "ART.MKD" give the suffix "D:\DB\ART.MKD", compared
                                ' ignoring case.
                                If h.FileName.EndsWith(nomeCartellaDB.TrimEnd("\"c) & "\" & nomeFileKeyTabella, StringComparison.InvariantCultureIgnoreCase) Then
                                    utenti &= utente.UserName & "|"
                                End If
                            End If
                        Next
                    End If
                Next
                result = monitorSession.Disconnect
                ' Cleared as soon as Disconnect returns, even on a non-zero result, so the Finally
                ' block does not disconnect a second time.
                connesso = False
                If result <> 0 Then
                    errori &= "#" & CInt(result) & " Monitor - Disconnessione non riuscita. Result = " & result.ToString & vbNewLine
                End If
            Catch ex As Exception
                ' Replaces any message added earlier. Names gathered before the exception are
                ' still returned by the final Return.
                errori = ex.ToString
            Finally
                If monitorSession IsNot Nothing Then
                    Try
                        If connesso Then
                            monitorSession.Disconnect()
                        End If
                    Catch
                    End Try
                    PRINOFEN.Common.AppFX.Utils.ComUtils.Release(monitorSession)
                End If
            End Try
            Return utenti.TrimEnd("|"c)
        End Function

    End Class

End Namespace
