Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace Servizi
    Public Class ServiziCrystalReport

        ''' <summary>
        ''' Points each data source connection of the report at the given server and database. It
        ''' uses integrated security, or the given user and password when integratedSecurity is
        ''' False.
        ''' </summary>
        Public Shared Sub SetConnection(ByVal Rpt As ReportDocument, ByVal server As String, ByVal database As String, ByVal integratedSecurity As Boolean, ByVal utente As String, ByVal password As String)
            For Each Tbl As IConnectionInfo In Rpt.DataSourceConnections
                If (integratedSecurity) Then
                    Tbl.SetConnection(server, database, True)
                Else
                    Tbl.SetConnection(server, database, utente, password)
                End If
                ' Only the main report walks its Subreports. The recursive calls pass subreports,
                ' whose IsSubreport is True, so recursion goes one level deep. If the main report
                ' has no data source connections, this loop never runs and its subreports are left
                ' unchanged.
                If Not Rpt.IsSubreport Then
                    For Each Subreport As ReportDocument In Rpt.Subreports
                        SetConnection(Subreport, server, database, integratedSecurity, utente, password)
                    Next
                End If
            Next Tbl
        End Sub

        ''' <summary>
        ''' Works like the overload above, but writes a complete connection string into each
        ''' connection's "Connection String" logon property instead of a server and database.
        ''' </summary>
        Public Shared Sub SetConnection(ByVal Rpt As ReportDocument, ByVal stringaDiConnessione As String, ByVal integratedSecurity As Boolean, ByVal utente As String, ByVal password As String)
            For Each Tbl As IConnectionInfo In Rpt.DataSourceConnections
                Tbl.LogonProperties.Set("Connection String", stringaDiConnessione)
                ' With integrated security no user or password is applied, so only the connection
                ' string is set.
                If Not integratedSecurity Then Tbl.SetLogon(utente, password)
                If Not Rpt.IsSubreport Then
                    For Each Subreport As ReportDocument In Rpt.Subreports
                        SetConnection(Subreport, stringaDiConnessione, integratedSecurity, utente, password)
                    Next Subreport
                End If
            Next Tbl
        End Sub

        ''' <summary>
        ''' Loads a report file chosen by the user. connessioneDb holds the add-on's database connection settings
        ''' (Utente, Password, StringaConnessione, IntegratedSecurity): once credentials or a connection string are
        ''' set, the report's connections are pointed at the connection string, or else at the given server and
        ''' database; otherwise the report keeps the connection it was saved with.
        ''' </summary>
        Public Shared Function LoadReportFromFile(ByVal percorso As String, ByVal connessioneDb As Object, ByVal server As String, ByVal database As String) As ReportDocument
            ' Checks that the file exists first, so a missing path fails with a message naming the
            ' file.
            If Not IO.File.Exists(percorso) Then
                Throw New ApplicationException(String.Format("File '{0}' inesistente.", percorso))
            End If
            Dim rpt As New ReportDocument
            rpt.Load(percorso)
            ' connessioneDb is typed as Object, so these member accesses are late-bound. An
            ' argument lacking any of these members fails at run time, not at compile time.
            If connessioneDb.CredenzialiOStringaConnessioneImpostati Then
                ' A blank or whitespace-only StringaConnessione selects the server/database
                ' overload. Otherwise the connection string is used and the server and database
                ' arguments are ignored.
                If String.IsNullOrWhiteSpace(connessioneDb.StringaConnessione) Then
                    SetConnection(rpt, server, database, connessioneDb.IntegratedSecurity, connessioneDb.Utente, connessioneDb.Password)
                Else
                    SetConnection(rpt, connessioneDb.StringaConnessione, connessioneDb.IntegratedSecurity, connessioneDb.Utente, connessioneDb.Password)
                End If
            End If
            Return rpt
        End Function

        ''' <summary>
        ''' Builds a default PageRequestContext and asks the report's format engine for the last
        ''' page number.
        ''' </summary>
        Public Shared Function GetLastPageNumber(ByVal rpt As ReportDocument) As Integer
            Dim rgc As ReportPageRequestContext = New PageRequestContext()
            Return rpt.FormatEngine.GetLastPageNumber(rgc)
        End Function
    End Class
End Namespace
