' Lists the databases on a server through a DTO session that is opened for one call and torn down
' afterwards. ConnectNewSession either returns a connected session or releases the COM object and
' rethrows. GetDatabaseNameList copies the database names into a list, then disconnects, and
' finally releases the session whatever happened.
Imports DTOLib2
Imports PRINOFEN.Common.AppFX.Utils

Namespace Data.Pervasive
Public Class DtoLibHelper

    ''' <summary>
    ''' These credentials are passed to every Connect call made here.
    ''' </summary>
    Friend Const DTO_USER_NAME As String = "PSQL_Master"
    Friend Const DTO_PASSWORD As String = "YOUR_DTO_PASSWORD"

    Private Shared Function ConnectNewSession(ByVal serverName As String) As DtoSession
        Dim dtoSession As New DtoSession
        Try
            Dim result As dtoResult = dtoSession.Connect(serverName, DTO_USER_NAME, DTO_PASSWORD)
            ' Any result other than DTO_EC_NoError becomes an exception carrying both the numeric
            ' code and the enum name.
            If result <> dtoResult.DTO_EC_NoError Then Throw New ApplicationException(String.Format("DtoSession.Connect, error: {0} - {1}", CInt(result), result.ToString))
            Return dtoSession
        Catch
            ' Releases the COM object on any failure, including the exception thrown just above,
            ' so a caller holds a session only when one is returned.
            ComUtils.Release(dtoSession)
            Throw
        End Try
    End Function

    Private Shared Sub DisconnectSession(ByRef dtoSession As DtoSession)
        If (dtoSession IsNot Nothing) Then
            Dim result As dtoResult
            result = dtoSession.Disconnect
            ' A failed disconnect throws. When called from a Finally, that exception replaces the
            ' pending return value or exception.
            If result <> dtoResult.DTO_EC_NoError Then Throw New ApplicationException(String.Format("DtoSession.Disconnect, error: {0} - {1}", CInt(result), result.ToString))
        End If
    End Sub

#Region "Get Database List"

    Public Shared Function GetDatabaseNameList(ByVal serverName As String) As IEnumerable(Of String)
        Dim dtoSession As DtoSession = Nothing
        Try
            dtoSession = ConnectNewSession(serverName)
            Try
                ' Names are copied into a list before the session is disconnected, so the returned
                ' sequence does not depend on the session.
                Dim l As New List(Of String)
                For Each dtoDb As DtoDatabase In dtoSession.Databases
                    l.Add(dtoDb.Name)
                Next
                Return l
            Catch ex As Exception
                Throw
            Finally
                DisconnectSession(dtoSession)
            End Try
        Catch ex As Exception
            Throw
        Finally
            ' Runs after the inner Finally has disconnected, so release always follows disconnect.
            ' If Connect failed, dtoSession is still Nothing here.
            ComUtils.Release(dtoSession)
        End Try
    End Function

#End Region

End Class
End Namespace
