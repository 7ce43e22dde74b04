' Opens the CSV viewer dialog modally and returns the rows the user selected. The second overload
' also passes a preselection file and key columns. Each overload skips the dialog when the file
' name is empty. It converts the integer selection mode to the dialog's enum. Any exception is
' shown in a message box titled with the application title instead of being rethrown.
Namespace UI.Csv
Public Class PresentationCsv

    Public Shared Function ShowCsv(frmTitle As String, fullCsvFileName As String, pathLayout As String, id As String, abilitaSelezione As Boolean, modalitaSelezione As Integer) As DataRowView()

        ' Stays Nothing when the file name is empty or the dialog throws, so callers must handle a
        ' Nothing result.
        Dim righeSelezionate As DataRowView() = Nothing
        If fullCsvFileName <> "" Then
            Try
                Using frm As New frmCsv(frmTitle, fullCsvFileName, pathLayout, id, abilitaSelezione, IntegerToModalitaSelezione(modalitaSelezione))
                    Call frm.ShowDialog()
                    ' Read after ShowDialog returns but before the Using block disposes the form.
                    righeSelezionate = frm.RigheSelezionate
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Return righeSelezionate

    End Function

    Public Shared Function ShowCsv(frmTitle As String, fullCsvFileName As String, pathLayout As String, id As String, abilitaSelezione As Boolean, modalitaSelezione As Integer, filePreselezione As String, colonneChiaveSelezione() As String) As DataRowView()

        Dim righeSelezionate As DataRowView() = Nothing
        If fullCsvFileName <> "" Then
            Try
                Using frm As New frmCsv(frmTitle, fullCsvFileName, pathLayout, id, abilitaSelezione, IntegerToModalitaSelezione(modalitaSelezione), filePreselezione, colonneChiaveSelezione)
                    Call frm.ShowDialog()
                    righeSelezionate = frm.RigheSelezionate
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Return righeSelezionate

    End Function

    ''' <summary>
    ''' Maps 1 to single-row selection and 2 to multi-row selection; any other value, such as 0 or
    ''' 3, gives None.
    ''' </summary>
    Private Shared Function IntegerToModalitaSelezione(ByVal i As Integer) As PRINOFEN.Common.UI.Csv.frmCsv.EnModalitaSelezione
        Select Case i
            Case 1
                Return PRINOFEN.Common.UI.Csv.frmCsv.EnModalitaSelezione.RigaSingola
            Case 2
                Return PRINOFEN.Common.UI.Csv.frmCsv.EnModalitaSelezione.RigaMultipla
            Case Else
                Return PRINOFEN.Common.UI.Csv.frmCsv.EnModalitaSelezione.None
        End Select
    End Function

End Class
End Namespace
