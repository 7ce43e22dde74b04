' Gives typed access to an embedded Crystal Reports definition and provides a cacheable component
' that produces it. rptGiornaleBollato names its .rpt resource. It exposes each report section and
' parameter field through a property that indexes ReportDefinition.Sections or
' DataDefinition.ParameterFields by position, so each name is only right while the .rpt keeps that
' order. CachedrptGiornaleBollato implements ICachedReport for Crystal's report cache. Its
' settings are fixed, and each CreateReport call builds a new rptGiornaleBollato that carries the
' component's Site.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Inherits ReportClass, which takes the report definition from the embedded resource named by the
''' properties below rather than from a file path.
''' </summary>
Public Class rptGiornaleBollato
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Short resource file name. Assignments are ignored, so this class cannot be pointed at
    ''' another report.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptGiornaleBollato.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always True, and the setter discards whatever is assigned.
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
    ''' Manifest name of the embedded .rpt, made of the root namespace plus the file name. If the
    ''' file or the namespace is renamed, this string has to follow or the resource cannot be found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "VELLANIA.Ring.rptGiornaleBollato.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Each section property reads ReportDefinition.Sections with a fixed index, here 0, on every
    ''' get. The attributes keep it out of the designer's property grid and out of serialization.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    ''' <summary>
    ''' Indices 1, 2 and 3 hold three separate page header sections at consecutive positions.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    ''' <summary>
    ''' The detail section is at index 4, between the page headers and the report footer.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    ''' <summary>
    ''' The page footer is at index 6, after the report footer at 5. Go by the index, not by the
    ''' kind of section.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    ''' <summary>
    ''' Parameter fields are also reached by position. This one is index 0, Parameter_CodiceFiscale
    ''' is index 10, and there are eleven parameter properties in all. Reordering the parameters in
    ''' the .rpt would make these names point at other fields.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_PaginaIniziale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CompanyName() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CompanyAddress() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_PartitaIVA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_ProvDef() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_NomePeriodo() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_SaldoDareIniziale and Parameter_SaldoAvereIniziale are the adjacent fields 6 and
    ''' 7, between Parameter_NomePeriodo at 5 and Parameter_RigaIniziale at 8.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_SaldoDareIniziale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_SaldoAvereIniziale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(7)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_RigaIniziale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(8)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_Anno is ParameterFields(9), the tenth field.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_Anno() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(9)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_CodiceFiscale() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(10)
        End Get
    End Property

End Class

''' <summary>
''' Factory component for Crystal's report cache. It keeps no fields of its own beyond what
''' Component provides.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
  Public Class CachedrptGiornaleBollato
    Inherits Component
    Implements ICachedReport

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fixed at True, so the cache may hand back a stored report for a request whose key matches.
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
    ''' Fixed at False, so database logon info is kept per cached report instead of being shared.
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
    ''' Reads CachedReportConstants.DEFAULT_TIMEOUT on each get, and nothing is stored per instance.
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
    ''' Creates a new report on each call and copies Site, so the report sits in the same container
    ''' as this component. The cache decides when this is called.
    ''' </summary>
    Public Overridable Overloads Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As rptGiornaleBollato = New rptGiornaleBollato
        rpt.Site = Site
        Return rpt
    End Function


    ''' <summary>
    ''' The request argument is never read, so this class adds nothing from the request to the key.
    ''' </summary>
    Public Overridable Overloads Function GetCustomizedCacheKey(request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        '
        ' The default key is the ToString() of the RequestContext
        '
        Return key
    End Function

End Class
