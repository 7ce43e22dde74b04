' Wraps DbUpgrader.Upgrade with progress feedback in the client. It subscribes to the per-version
' event to update a status-bar message, and a 30-second timer shows that message again while the
' upgrade runs. Metadata auto-refresh is off for the whole run. The Finally block turns it back
' on, unhooks the handler and stops the timer. Errors are shown in the status bar and in a message
' box, then rethrown.
Imports VELLANIA.Ring.Servizi

Friend Class DbUpgradeUI
    Private Shared WithEvents oTimer As Timers.Timer
    ''' <summary>
    ''' Latest progress text. The version handler writes it and the timer reads it, so each tick
    ''' repeats the message for the version currently running.
    ''' </summary>
    Private Shared MsgInCorso As String = ""

    Friend Shared Sub UpgradeDb(ByVal repairMode As Boolean)
        AddHandler DbUpgrader.UpgradingToVersion, AddressOf UpgradingToVersionHandler

        oTimer = New Timers.Timer()
        oTimer.Interval = 30000

        Try
            ' When no updates are pending, no message is shown and nothing is upgraded, but the
            ' Finally cleanup still runs.
            If ServiziInstallInfo.DbUpdatesAvailable() Then
                Dim msgFine As String

                If repairMode Then
                    MsgInCorso = String.Format("Riparazione database Add-On {0} in corso...", AddonInfo.Name)
                    msgFine = String.Format("Riparazione database Add-On {0} terminata.", AddonInfo.Name)
                Else
                    MsgInCorso = String.Format("Aggiornamento database Add-On {0} in corso...", AddonInfo.Name)
                    msgFine = String.Format("Aggiornamento database Add-On {0} completato.", AddonInfo.Name)
                End If

                MostraMsgInCorso()
                Common.AddOn.sboApp.MetadataAutoRefresh = False
                ' The timer starts only after the first message is shown, so the first tick comes
                ' about 30 seconds into the upgrade.
                oTimer.Enabled = True
                DbUpgrader.Upgrade(repairMode)
                Common.AddOn.StatusBarMsg(msgFine, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch ex As Exception
            StopDisposeTimer()
            Common.AddOn.StatusBarMsg("Errore in fase di aggiornamento del database", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.AddOn.sboApp.MessageBox("Errore in fase di aggiornamento del database: " & ex.ToString())
            ' The failure is rethrown after the user has been told, so the caller still sees it.
            Throw
        Finally
            RemoveHandler DbUpgrader.UpgradingToVersion, AddressOf UpgradingToVersionHandler
            StopDisposeTimer()
            Common.AddOn.sboApp.MetadataAutoRefresh = True
        End Try
    End Sub

    Private Shared Sub UpgradingToVersionHandler(ByVal version As Integer, ByVal repairMode As Boolean)
        If repairMode Then
            MsgInCorso = String.Format("Riparazione database Add-On {0} (versione {1}) in corso...", AddonInfo.Name, version)
        Else
            MsgInCorso = String.Format("Aggiornamento database Add-On {0} (versione {1}) in corso...", AddonInfo.Name, version)
        End If
        MostraMsgInCorso()
    End Sub

    Private Shared Sub MostraMsgInCorso()
        Common.AddOn.StatusBarMsg(MsgInCorso, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
    End Sub

    Private Shared Sub StopDisposeTimer()
        If oTimer IsNot Nothing Then
            oTimer.Enabled = False
            oTimer.Dispose()
        End If
    End Sub

    Private Shared Sub oTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles oTimer.Elapsed
        Try
            ' Pending WM_TIMER messages are removed before the text is shown again. Any error in a
            ' tick is ignored, and that tick just skips the refresh.
            Common.AddOn.sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)

            MostraMsgInCorso()
        Catch ex As Exception

        End Try
    End Sub
End Class
