' Opens a given XtraReport in a modal ribbon end-user designer and replaces the designer's save
' commands with a handler that serializes the layout. ShowEndUserDesigner hooks DesignPanelLoaded
' before OpenReport, so each loaded panel gets a SaveCommandHandler carrying this helper's file
' name and format flag. On save, the layout bytes go to the shared Salvato event, and they are
' also written to the file when a name was given. After the dialog closes, the active report is
' closed and the form is disposed.
Imports System.IO
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner
Namespace UI.Utils
Public Class XtraReportEndUserDesignerHelper
    Private mdiController As XRDesignMdiController
    Private _Rpt As XtraReport
    Private _LayoutFileName As String
    Private _UseXmlFormat As Boolean

    ''' <summary>
    ''' On save the layout is also written to layoutFileName unless it is blank or whitespace.
    ''' </summary>
    Public Sub New(rpt As XtraReport, layoutFileName As String, useXmlFormat As Boolean)
        _Rpt = rpt
        _LayoutFileName = layoutFileName
        _UseXmlFormat = useXmlFormat
    End Sub

    ''' <summary>
    ''' With an empty file name, saving only produces bytes for Salvato and nothing is written to
    ''' disk.
    ''' </summary>
    Public Sub New(rpt As XtraReport, useXmlFormat As Boolean)
        _Rpt = rpt
        _LayoutFileName = String.Empty
        _UseXmlFormat = useXmlFormat
    End Sub

    Public Delegate Sub SalvatoEventHandler(reportData As Byte())
    ''' <summary>
    ''' Shared, so subscribers receive saves from every helper instance and stay attached until they
    ''' are removed.
    ''' </summary>
    Public Shared Event Salvato As SalvatoEventHandler

    Private Class SaveCommandHandler
        Implements ICommandHandler
        Private panel As XRDesignPanel
        Private _LayoutFileName As String
        Private _UseXmlFormat As Boolean

        Public Sub New(panel As XRDesignPanel, layoutFileName As String, useXmlFormat As Boolean)
            Me.panel = panel
            _LayoutFileName = layoutFileName
            _UseXmlFormat = useXmlFormat
        End Sub

        Public Sub HandleCommand(command As ReportCommand, args As Object()) Implements ICommandHandler.HandleCommand
            Save()
        End Sub

        Public Function CanHandleCommand(command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean Implements ICommandHandler.CanHandleCommand
            ' Only SaveFile, SaveFileAs and SaveAll are taken here. For every other command
            ' useNextHandler is True and False is returned, so the designer's next handler runs.
            useNextHandler = command <> ReportCommand.SaveFile AndAlso command <> ReportCommand.SaveFileAs AndAlso command <> ReportCommand.SaveAll
            Return Not useNextHandler
        End Function

        ''' <summary>
        ''' The layout always goes to a MemoryStream first, so Salvato gets bytes even when no file
        ''' is written. _UseXmlFormat picks XML or the default SaveLayout format for both targets.
        ''' </summary>
        Private Sub Save()
            Dim reportData As Byte()
            Using ms = New MemoryStream
                If _UseXmlFormat Then
                    panel.Report.SaveLayoutToXml(ms)
                    If Not String.IsNullOrWhiteSpace(_LayoutFileName) Then
                        panel.Report.SaveLayoutToXml(_LayoutFileName)
                    End If
                Else
                    panel.Report.SaveLayout(ms)
                    If Not String.IsNullOrWhiteSpace(_LayoutFileName) Then
                        panel.Report.SaveLayout(_LayoutFileName)
                    End If
                End If
                reportData = ms.ToArray()
            End Using
            RaiseEvent Salvato(reportData)
            ' Set only after the event handlers return, so the panel is marked saved once the
            ' bytes have been delivered.
            panel.ReportState = ReportState.Saved
        End Sub
    End Class

    Public Sub ShowEndUserDesigner()
        Dim designer As New XRDesignRibbonForm()
        mdiController = designer.DesignMdiController
        ' Attached before OpenReport, so the panel created for _Rpt raises the event into this
        ' handler.
        AddHandler mdiController.DesignPanelLoaded, AddressOf mdiController_DesignPanelLoaded
        mdiController.OpenReport(_Rpt)
        ' ShowDialog blocks until the designer closes, so the cleanup below runs only after
        ' editing ends.
        designer.ShowDialog()
        If mdiController.ActiveDesignPanel IsNot Nothing Then mdiController.ActiveDesignPanel.CloseReport()
        designer.Dispose()
    End Sub

    Private Sub mdiController_DesignPanelLoaded(sender As Object, e As DesignerLoadedEventArgs)
        Dim designPanel As XRDesignPanel = DirectCast(sender, XRDesignPanel)
        ' Each loaded panel gets its own handler, bound to that panel, so a save serializes that
        ' panel's report.
        mdiController.AddCommandHandler(New SaveCommandHandler(designPanel, _LayoutFileName, _UseXmlFormat))
    End Sub
End Class
End Namespace
