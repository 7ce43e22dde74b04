' Opens three utility forms modally, one per shared method: each is created, shown with ShowDialog
' and disposed by Using when the dialog closes. Any exception while creating or showing it is
' caught and its message shown in an error box titled with the application title, so callers
' receive no exception.
Imports System.Windows.Forms
Imports PRINOFEN.Common.Servizi
Imports PRINOFEN.Common.UI.Client

Namespace UI.Utils

    Public Class PresentationUtils
        Public Shared Sub ShowValidatoreXml()
            Try
                Using frm As New frmValidatoreXml

                    frm.ShowDialog()

                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Public Shared Sub ShowVisualizzatoreDocumentiElettronici()
            Try
                Using frm As New frmVisualizzatoreDocElettronici

                    frm.ShowDialog()

                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Public Shared Sub ShowRimozioneFirmeCAdES()
            Try
                Using frm As New frmRimozioneFirmeCAdES

                    frm.ShowDialog()

                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub


    End Class

End Namespace
