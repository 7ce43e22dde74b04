Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Typed wrapper over the report rptLiquidazioneIVA.rpt. Its data source is DsRptLiquidazioneIVA (RiepilogoIva); its parameters are the company's
''' data, the period and every amount of the settlement (ServiziLiquidazioneIva.GetReport). The register
''' group header and footer are the sections the summary hides when it is not split by register.
''' </summary>
Public Class rptLiquidazioneIVA
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The setter ignores its value, so the resource name is fixed to this report.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptLiquidazioneIVA.rpt"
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
            Return "VELLANIA.Ring.Servizi.rptLiquidazioneIVA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ghNomeRegistroIva() As Section
        Get
            Return Me.ReportDefinition.Sections("ghNomeRegistroIva")
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property gfNomeRegistroIva() As Section
        Get
            Return Me.ReportDefinition.Sections("gfNomeRegistroIva")
        End Get
    End Property

End Class
