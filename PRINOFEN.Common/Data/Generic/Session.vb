' Counts nested opens of the shared connection and transaction in static counters, so
' ProviderHelper acts only at the outermost level. Each Open must be paired with Close, and each
' OpenWithTransaction with Close(CloseMode). The close methods decrement their counter before
' calling ProviderHelper, which reads these counters to decide whether to disconnect or end the
' transaction.
Imports System.Data.Common
Imports PRINOFEN.Common.Data

Namespace Data.Generic
Public Class Session

    Private Shared _SessionCount As Integer
    Private Shared _TransCount As Integer

    Public Enum CloseMode
        Commit = 0
        Rollback = 1
    End Enum

#Region "Apertura"

    Public Shared Sub Open()
        ProviderHelper.Connect()
        ' The count rises only after Connect succeeds, so a failed connect leaves it unchanged.
        _SessionCount += 1
    End Sub

    Public Shared Sub OpenWithTransaction()
        Open()
        Try
            OpenTransaction()
        Catch
            ' If starting the transaction fails, the session just opened is closed again before
            ' rethrowing, so the count stays balanced.
            Close()
            Throw
        End Try
    End Sub

    Private Shared Sub OpenTransaction()
        ProviderHelper.BeginTrans()
        _TransCount += 1
    End Sub

#End Region

#Region "Chiusura"

    Public Shared Sub Close()
        _SessionCount -= 1
        ' The count is clamped at zero, so an unmatched Close cannot drive it negative.
        If _SessionCount < 0 Then _SessionCount = 0
        ProviderHelper.Disconnect()

    End Sub

    Public Shared Sub Close(transactionEndMode As CloseMode)
        _TransCount -= 1
        If _TransCount < 0 Then _TransCount = 0
        Try
            Select Case transactionEndMode
                Case CloseMode.Commit
                    ProviderHelper.CommitTrans()
                Case CloseMode.Rollback
                    ProviderHelper.RollbackTrans()
            End Select
        Finally
            ' The session is released in Finally, so the connection can still be dropped even when
            ' the commit or rollback throws.
            Close()
        End Try
    End Sub

#End Region

#Region "Properties"

    Friend Shared ReadOnly Property SessionCount As Integer
        Get
            Return _SessionCount
        End Get
    End Property

    Public Shared ReadOnly Property TransCount As Integer
        Get
            Return _TransCount
        End Get
    End Property

#End Region

End Class
End Namespace
