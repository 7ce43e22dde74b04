' Reference-counts nested sessions and transactions shared by all callers in the process. Open
' connects and increments the session count, and Close decrements it before
' ProviderHelper.Disconnect, so only the last Close drops the connection. OpenWithTransaction must
' be paired with Close(mode), which lowers the transaction count so that only the outermost close
' commits or rolls back.
Imports System
Imports System.Data.Odbc

Namespace Data.Pervasive.Odbc

    Public Class Session

        Public Enum CloseMode
            Commit
            Rollback
        End Enum

        Private Shared _SessionCount As Integer
        Private Shared _TransCount As Integer

        ' Open the session and connect
        Public Shared Sub Open()
            ProviderHelper.Connect()
            ' Counted only after Connect succeeds, so a failed connection adds no session.
            _SessionCount += 1
        End Sub

        ' Open the session and connect and create a BeginTransaction
        Public Shared Sub OpenWithTransaction()
            Open()
            Try
                OpenTransaction()
            Catch
                ' Undoes the session count when BeginTrans fails, so the count stays balanced.
                Close()
                Throw
            End Try
        End Sub

        ' Creates a BeginTransaction
        Private Shared Sub OpenTransaction()
            ProviderHelper.BeginTrans()
            _TransCount += 1
        End Sub

        ' Close the session and disconnect
        Public Shared Sub Close()
            ' Clamping at zero keeps extra Close calls from leaving the count negative.
            _SessionCount -= 1
            If _SessionCount < 0 Then
                _SessionCount = 0
            End If
            ProviderHelper.Disconnect()
        End Sub

        ' Close and callc Committ or Rollback
        Public Shared Sub Close(transactionEndMode As CloseMode)
            ' Lowered before commit or rollback, because ProviderHelper acts only when it sees
            ' zero.
            _TransCount -= 1
            If _TransCount < 0 Then
                _TransCount = 0
            End If
            Try
                Select Case transactionEndMode
                    Case CloseMode.Commit
                        ProviderHelper.CommitTrans()
                    Case CloseMode.Rollback
                        ProviderHelper.RollbackTrans()
                End Select
            Finally
                ' Runs in Finally, so the session is released even when the commit or rollback
                ' throws.
                Close()
            End Try
        End Sub

        Friend Shared ReadOnly Property SessionCount As Integer
            Get
                Return _SessionCount
            End Get
        End Property

        Friend Shared ReadOnly Property TransCount As Integer
            Get
                Return _TransCount
            End Get
        End Property

    End Class

End Namespace
