Namespace Data.Access
''' <summary>
''' Classe che gestisce le transazioni e le connessioni sul database Access.
''' </summary>
''' <remarks></remarks>
Public Class Session

#Region "Variabili private"

    ''' <summary>
    ''' Numero di sessioni aperte.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _SessionCount As Integer

    ''' <summary>
    ''' Numero di transazioni aperte.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _TransCount As Integer
#End Region

#Region "Enumerativi"
    ''' <summary>
    ''' The mode passed to the outermost Close decides whether the shared transaction ends with a
    ''' commit or a rollback.
    ''' </summary>
    Public Enum CloseMode
        ''' <summary>Commit transazione.</summary>
        Commit = 0
        ''' <summary>Rollback transazione.</summary>
        Rollback = 1
    End Enum
#End Region

#Region "Metodi pubblici"
    ''' <summary>
    ''' Apre una connessione verso una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Open()
        ' Connect runs before the count is raised, so a failed open leaves the count unchanged and
        ' needs no Close.
        ProviderHelper.Connect()
        _SessionCount += 1
    End Sub

    ''' <summary>
    ''' Apre una connessione verso una base dati Access con una transazione in corso.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub OpenWithTransaction()
        ' The connection must be open before BeginTrans, which uses it.
        Open()
        Try
            OpenTransaction()
        Catch
            Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Inizia una transazione agendo su una base dati Access.
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Data Source</term>
    ''' <description>Nome del database (server e nome della base dati)</description>
    ''' </listheader>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub OpenTransaction()
        ProviderHelper.BeginTrans()
        ' The count rises on every call, even when BeginTrans reuses the existing transaction, so
        ' it tracks nesting depth.
        _TransCount += 1
    End Sub

    ''' <summary>
    ''' Chiude la connessione verso una base dati Access.
    ''' </summary>
    Public Shared Sub Close()
        _SessionCount -= 1
        ' The count is clamped at 0 so extra Close calls cannot make it negative. It is
        ' decremented before Disconnect, which acts only at zero.
        If (_SessionCount < 0) Then _SessionCount = 0
        ProviderHelper.Disconnect()
    End Sub

    ''' <summary>
    ''' Effettua il commit/rollback di una transazione e chiude la connessione verso una base dati Access.
    ''' </summary>
    Public Shared Sub Close(ByVal transactionEndMode As CloseMode)
        ' Example: after two OpenWithTransaction calls, the first Close(Commit) leaves a count of
        ' 1 and commits nothing. The second Close commits all the work.
        _TransCount -= 1
        If (_TransCount < 0) Then _TransCount = 0

        Try
            Select Case transactionEndMode
                Case CloseMode.Commit
                    ProviderHelper.CommitTrans()
                Case CloseMode.Rollback
                    ProviderHelper.RollbackTrans()
            End Select
        Finally
            ' The transaction is ended before the connection closes, because Disconnect disposes the
            ' connection.
            Close()
        End Try
    End Sub

#End Region

#Region "Proprietà pubbliche"

    ''' <summary>
    ''' Numero di sessioni aperte.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared ReadOnly Property SessionCount() As Integer
        Get
            Return _SessionCount
        End Get
    End Property

    ''' <summary>
    ''' Conteggio delle transazioni aperte.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared ReadOnly Property TransCount() As Integer
        Get
            Return _TransCount
        End Get
    End Property

#End Region

End Class
End Namespace
