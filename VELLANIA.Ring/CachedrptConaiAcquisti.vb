Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Cache wrapper for rptConaiAcquisti. Setters ignore values: caching stays on, logon info is never
''' shared and the timeout is always the default.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
  Public Class CachedrptConaiAcquisti
    Inherits Component
    Implements ICachedReport

    Public Sub New()
    End Sub

    Public Overridable Overloads Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(Value As Boolean)
            '
            ' Do nothing, since the caching of this report object cannot be turned off 
            '
        End Set
    End Property

    Public Overridable Overloads Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(Value As Boolean)
            '
            ' Do nothing, since the ShareDBLogonInfo of this report object cannot be turned off 
            '
        End Set
    End Property

    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(Value As TimeSpan)
            '
            ' Do nothing, the cache timeout of this report will always be set to the default value
            '
        End Set
    End Property


    Public Overridable Overloads Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        ' Each call builds a new report and passes on this component's Site.
        Dim rpt As rptConaiAcquisti = New rptConaiAcquisti
        rpt.Site = Site
        Return rpt
    End Function


    ''' <summary>
    ''' Returning Nothing leaves the cache key to the default, the same as the other report
    ''' wrappers.
    ''' </summary>
    Public Overridable Overloads Function GetCustomizedCacheKey(request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        '
        ' The default key is the ToString() of the RequestContext
        '
        Return key
    End Function

End Class
