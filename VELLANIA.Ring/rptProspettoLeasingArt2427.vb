Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Typed wrapper over the report rptProspettoLeasingArt2427.rpt. Its data source is a list of DtoRptLeasing2427 (a row per contract and year); its
''' parameters are the company's name, address and VAT number (ServiziContrattoLeasing.ProspettoArticolo2427.GetReport).
''' </summary>
Public Class rptProspettoLeasingArt2427
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The setter ignores its value, so the resource name is fixed to this report.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptProspettoLeasingArt2427.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "VELLANIA.Ring.rptProspettoLeasingArt2427.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

End Class
