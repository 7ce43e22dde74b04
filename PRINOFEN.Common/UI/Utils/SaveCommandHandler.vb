' Replaces the report designer's save commands with a save confined to one folder and one
' file-name prefix. CanHandleCommand claims SaveFile and SaveFileAs always, and SaveAll only while
' the report is Changed; HandleCommand then runs Save. Save asks for a name in a dialog, warns and
' stops on a path outside _PathReport, a name without the prefix or a reserved name, and otherwise
' saves and marks the panel Saved.
Imports PRINOFEN.Common.UI.ClientServer.Utilities
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UserDesigner

Namespace UI.Utils

Public Class SaveCommandHandler
    Implements ICommandHandler

    Private panel As XRDesignPanel
    Private fileName As String = String.Empty
    Private _PathReport As String = String.Empty
    Private _prefisso As String = String.Empty
    Private _NomiRiservati As IList(Of String)

    Public Sub New(ByVal panel As XRDesignPanel, ByVal fileName As String, ByVal pathReport As String, ByVal prefissoReport As String, ByVal nomiRiservati As IList(Of String))
        Me.panel = panel
        Me.fileName = fileName
        _PathReport = pathReport
        _prefisso = prefissoReport
        _NomiRiservati = nomiRiservati
    End Sub

    Public Function CanHandleCommand(ByVal command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean Implements ICommandHandler.CanHandleCommand
        ' useNextHandler is never assigned, so it keeps the value the caller passed.
        Return command = ReportCommand.SaveFileAs OrElse command = ReportCommand.SaveFile OrElse (command = ReportCommand.SaveAll AndAlso panel.ReportState = ReportState.Changed)
    End Function

    Public Sub HandleCommand(ByVal command As ReportCommand, ByVal args() As Object) Implements ICommandHandler.HandleCommand
        If Not CanHandleCommand(command, True) Then Return
        Save()
    End Sub

    Private Sub Save()
        Dim sf As New SaveFileDialog
        sf.AddExtension = True
        sf.CheckPathExists = False
        sf.CheckFileExists = False
        sf.DefaultExt = "repx"
        sf.InitialDirectory = _PathReport
        ' Avoids doubling the prefix: with prefix "ABC_", "ABC_Orders" is kept and "Orders"
        ' becomes "ABC_Orders".
        If fileName.StartsWith(_prefisso, StringComparison.CurrentCultureIgnoreCase) Then
            sf.FileName = fileName
        Else
            sf.FileName = _prefisso & fileName
        End If

        Dim result = sf.ShowDialog()
        Dim ws = sf.FileName
        sf.Dispose()
        If result <> DialogResult.OK Then Return

        ' The directory part keeps its trailing backslash and is compared ignoring case, so
        ' _PathReport must end in one: C:\Rep\x.repx gives C:\Rep\, which does not equal C:\Rep.
        If Not String.Equals(ws.Substring(0, ws.LastIndexOf("\") + 1), _PathReport, StringComparison.CurrentCultureIgnoreCase) Then

            MessageBox.Show("Impossibile salvare nella cartella specificata." & ControlChars.NewLine & _
                            "Salvataggio possibile solo nella cartella: " & _PathReport & ControlChars.NewLine & _
                            " Inserito " & ws.Substring(0, ws.LastIndexOf("\") + 1), "Percorso non valido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not ws.Substring(ws.LastIndexOf("\") + 1).StartsWith(_prefisso, StringComparison.CurrentCultureIgnoreCase) Then

            MessageBox.Show("Impossibile salvare il file con il nome specificato." & ControlChars.NewLine & _
                            "Il nome del file deve iniziare con: " & _prefisso & ControlChars.NewLine & _
                            " Inserito " & ws.Substring(ws.LastIndexOf("\") + 1), "Nome file non valido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' A reserved entry matches only when it equals the whole chosen path, ignoring case.
        If _NomiRiservati.Any(Function(n) String.Equals(n, ws, StringComparison.InvariantCultureIgnoreCase)) Then

            MessageBox.Show("Impossibile salvare il file con il nome specificato." & ControlChars.NewLine & _
                            "Il nome è riservato per il sistema.", "Nome file non valido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        panel.SaveReport(ws)
        ' Marking the report Saved stops SaveAll from being claimed again until the report
        ' changes.
        panel.ReportState = ReportState.Saved

    End Sub

End Class
End Namespace
