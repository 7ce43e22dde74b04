' Wraps an embedded Crystal Reports definition with typed, position-based accessors and adds a
' cacheable factory for it. rptMastriniContabili fixes its resource names. It maps sixteen section
' properties and nine parameter properties onto ReportDefinition.Sections and
' DataDefinition.ParameterFields by index, so a property points at the right object only while the
' .rpt keeps that order. CachedrptMastriniContabili implements ICachedReport with fixed cache
' settings. It builds a new rptMastriniContabili carrying its own Site on each CreateReport call.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Inherits ReportClass, which takes its definition from the embedded resource named below rather
''' than from a file on disk.
''' </summary>
Public Class rptMastriniContabili
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' File name only. The setter ignores assignments, so the report identity cannot change at run
    ''' time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptMastriniContabili.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always True, and writes are discarded.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Manifest name of the embedded .rpt, made of the root namespace plus the file name. Renaming
    ''' the file or the namespace breaks the lookup unless this string follows.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "VELLANIA.Ring.rptMastriniContabili.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Section1 and Section2 at indices 0 and 1 come before the page header at 2. Their names say
    ''' nothing about their kind, so only the index identifies them.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    ''' <summary>
    ''' ghBpAccount at index 3 is the first of the group headers. The GroupHeaderSection5, 4 and 1
    ''' that follow sit at 4, 5 and 6, so the numbers in the names do not follow the index order.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ghBpAccount() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    ''' <summary>
    ''' ghLine at index 7 closes the run of group headers, and Section3 at 8 sits between the
    ''' headers and the footers.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ghLine() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property

    ''' <summary>
    ''' The group footers run from index 9 to 13, with names numbered 2, 1, 4, 5, 3 in that order.
    ''' For example, GroupFooterSection1 is Sections(10), not Sections(9).
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(9)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(10)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(11)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(12)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(13)
        End Get
    End Property

    ''' <summary>
    ''' Section4 and Section5 are the last two sections, at indices 14 and 15, sixteen sections in
    ''' all.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(14)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(15)
        End Get
    End Property

    ''' <summary>
    ''' Parameter indices belong to this report alone. CompanyName is field 0 here, while
    ''' rptGiornaleBollato has it at 1, so accessors cannot be copied between report classes by name
    ''' and index together.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CompanyName() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CompanyAddress() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_PartitaIVA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_DataDa and Parameter_DataA are the adjacent fields 3 and 4.
    ''' Parameter_CodiceBpContoDa and Parameter_CodiceBpContoA are 6 and 7, each reached by its own
    ''' index.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_DataDa() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_DataA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_SoloPartiteAperte is field 5, between the two adjacent pairs.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_SoloPartiteAperte() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CodiceBpContoDa() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CodiceBpContoA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(7)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_CodiceFiscale is the last field, at index 8, so the parameter properties cover
    ''' indices 0 to 8.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CodiceFiscale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(8)
        End Get
    End Property

End Class

''' <summary>
''' Factory component for Crystal's report cache. It keeps no fields of its own beyond what
''' Component provides.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
  Public Class CachedrptMastriniContabili
    Inherits Component
    Implements ICachedReport

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fixed at True, so the cache may reuse a stored report for a request with a matching key.
    ''' </summary>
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

    ''' <summary>
    ''' Fixed at False, so database logon info stays with each cached report and is not shared.
    ''' </summary>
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

    ''' <summary>
    ''' Returns the library's default constant on every get, and nothing is kept per instance.
    ''' </summary>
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


    ''' <summary>
    ''' Each call creates a new rptMastriniContabili and copies this component's Site to it. The
    ''' cache decides when to call this.
    ''' </summary>
    Public Overridable Overloads Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As rptMastriniContabili = New rptMastriniContabili
        rpt.Site = Site
        Return rpt
    End Function


    ''' <summary>
    ''' The request is not inspected, so no value from it is added to the key here.
    ''' </summary>
    Public Overridable Overloads Function GetCustomizedCacheKey(request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        '
        ' The default key is the ToString() of the RequestContext
        '
        Return key
    End Function

End Class
