Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Typed wrapper over the report rptRegistroIVA.rpt. Its data source is DsRptRegistroIVA (RegistroIvaDataTable); its parameters are the
''' company's data, year, period, print kind, title, extra text, summary labels and first page
''' (ServiziRegistriIva.GetReportRegistro).
''' </summary>
Public Class rptRegistroIVA
    Inherits ReportClass

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The setter ignores its value, so the resource name is fixed to this report.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "rptRegistroIVA.rpt"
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
            Return "VELLANIA.Ring.Servizi.rptRegistroIVA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

End Class
