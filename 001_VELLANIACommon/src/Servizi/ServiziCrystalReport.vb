Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace Servizi
    Public Class ServiziCrystalReport

        Public Shared Sub SetConnection(ByVal Rpt As ReportDocument, ByVal server As String, ByVal database As String, ByVal integratedSecurity As Boolean, ByVal utente As String, ByVal password As String)
            For Each Tbl As IConnectionInfo In Rpt.DataSourceConnections
                If (integratedSecurity) Then
                    Tbl.SetConnection(server, database, True)
                Else
                    Tbl.SetConnection(server, database, utente, password)
                End If
                If Not Rpt.IsSubreport Then
                    For Each Subreport As ReportDocument In Rpt.Subreports
                        SetConnection(Subreport, server, database, integratedSecurity, utente, password)
                    Next
                End If
            Next Tbl
        End Sub

        Public Shared Sub SetConnection(ByVal Rpt As ReportDocument, ByVal stringaDiConnessione As String, ByVal integratedSecurity As Boolean, ByVal utente As String, ByVal password As String)
            For Each Tbl As IConnectionInfo In Rpt.DataSourceConnections
                Tbl.LogonProperties.Set("Connection String", stringaDiConnessione)
                If Not integratedSecurity Then Tbl.SetLogon(utente, password)
                If Not Rpt.IsSubreport Then
                    For Each Subreport As ReportDocument In Rpt.Subreports
                        SetConnection(Subreport, stringaDiConnessione, integratedSecurity, utente, password)
                    Next Subreport
                End If
            Next Tbl
        End Sub

        Public Shared Function GetLastPageNumber(ByVal rpt As ReportDocument) As Integer
            Dim rgc As ReportPageRequestContext = New PageRequestContext()
            Return rpt.FormatEngine.GetLastPageNumber(rgc)
        End Function
    End Class
End Namespace
