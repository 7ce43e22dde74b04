' Exposes the rptProspettoLeasingOIC report as a Crystal Reports cached-report source that the
' report engine can ask for new report instances. CreateReport creates a fresh document on each
' call and gives it this component's Site. The caching properties return constant values and have
' empty setters, so callers cannot override caching, logon sharing or timeout.
Imports System.ComponentModel

Imports CrystalDecisions.Shared

Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedrptProspettoLeasingOIC
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport

#Region " Component  Designer generated code "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc As New rptProspettoLeasingOIC
        ' The new report inherits the component's container context through Site, which is Nothing
        ' when the component is not sited.
        rptDoc.Site = Site
        Return rptDoc
    End Function

#End Region

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' Caching is fixed on; any value assigned is discarded.
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' Database logon info is never marked as shared, whatever a caller assigns.
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' The default key is the ReportSource + Locale + Parameter Fields + Database Login + Selection Formula 
        Dim key As String = Nothing
        ' A Nothing key leaves key construction to the engine's default.
        Return key
    End Function

    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' The library's default timeout is always returned, even after a caller sets another
            ' value.
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property
End Class
