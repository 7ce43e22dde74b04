' Runs a shared timer during a long operation: every 49 seconds it removes pending WM_TIMER
' messages from the SAP UI application and repeats the status bar warning, if one was given.
' StartHandle stops any previous timer first, so only one runs at a time. StopHandle disposes the
' timer and clears the message.
Imports System.Timers

Namespace UI
Public Class LongRunningOperationHelper

	Private Shared WithEvents TimerRWM As Timer

	Private Shared _StatusBarMessage As String

	Public Shared Sub StartHandle(ByVal statusBarMessage As String)
		StopHandle()
		_StatusBarMessage = statusBarMessage
		TimerRWM = New Timer
		TimerRWM.Interval = 49000
		TimerRWM.Enabled = True
	End Sub

	Public Shared Sub StopHandle()
		If TimerRWM IsNot Nothing Then
			TimerRWM.Enabled = False
			TimerRWM.Dispose()
			TimerRWM = Nothing
			_StatusBarMessage = ""
		End If
	End Sub

	Private Shared Sub TimerRWM_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerRWM.Elapsed
		AddOn.sboApp.RemoveWindowsMessage(SAPbouiCOM.BoWindowsMessageType.bo_WM_TIMER, True)
		If Not String.IsNullOrWhiteSpace(_StatusBarMessage) Then
			AddOn.StatusBarMsg(_StatusBarMessage, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
		End If
	End Sub
End Class
End Namespace
