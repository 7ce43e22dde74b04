Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Typed wrapper over the report rptRiepilogoPlafond.rpt. Its data source is DsRptRiepilogoPlafond (LiquidazioneIva); its parameters are the
''' company's data and the two purchase-group labels (ServiziPlafond.GetReportRiepilogo).
''' </summary>
Public Class rptRiepilogoPlafond
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The setter ignores its value, so the resource name is fixed to this report.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptRiepilogoPlafond.rpt"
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
            Return "VELLANIA.Ring.Servizi.rptRiepilogoPlafond.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

End Class
