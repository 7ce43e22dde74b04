' Counts nested opens of the shared connection and transaction kept by ProviderHelper. Each Open
' must be paired with Close(), and each OpenWithTransaction with Close(mode). The counters are
' decremented before ProviderHelper is called, so only the last close disconnects and only the
' outermost Close(mode) commits or rolls back. The counters are Shared, so every caller in the
' process shares them.
Namespace Data.Pervasive.Native

    Public Class Session

#Region "Fields"

        Private Shared _SessionCount As Integer
        Private Shared _TransCount As Integer

#End Region

#Region "Props"

        Friend Shared ReadOnly Property SessionCount() As Integer
            Get
                Return _SessionCount
            End Get
        End Property

        Friend Shared ReadOnly Property TransCount() As Integer
            Get
                Return _TransCount
            End Get
        End Property

#End Region

#Region "Enums"

        Public Enum CloseMode
            Commit
            Rollback
        End Enum

#End Region

#Region "Methods"

        Public Shared Sub Open()
            ProviderHelper.Connect()
            ' Incremented only after Connect succeeds, so a failed connect leaves the count
            ' unchanged.
            _SessionCount += 1
        End Sub

        Public Shared Sub OpenWithTransaction()
            Open()
            Try
                OpenTransaction()
            Catch
                ' Undoes the Open when BeginTrans fails, so the session count stays balanced.
                Close()
                Throw
            End Try
        End Sub

        Private Shared Sub OpenTransaction()
            ProviderHelper.BeginTrans()
            _TransCount += 1
        End Sub

        Public Shared Sub Close()
            _SessionCount -= 1
            If _SessionCount < 0 Then
                _SessionCount = 0
            End If
            ProviderHelper.Disconnect()
        End Sub

        Public Shared Sub Close(ByVal transactionEndMode As CloseMode)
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
                ' Runs even when the commit or rollback throws, so the session is always closed.
                Close()
            End Try
        End Sub

#End Region

    End Class

End Namespace
