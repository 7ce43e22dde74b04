Namespace UI.Utils
''' <summary>
''' The "please wait" window shown by DXWaitFormHelper while a long job runs.
''' </summary>
Public Class frmAttendereWaitForm
    Inherits DevExpress.XtraWaitForm.WaitForm

    ''' <summary>
    ''' Docked to fill the form, this panel holds the text that SetCaption and SetDescription
    ''' replace at run time.
    ''' </summary>
    Friend ProgressPanel1 As New DevExpress.XtraWaitForm.ProgressPanel With {.Caption = "Attendere", .Description = "Elaborazione in corso...", .Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = "Attendere"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterScreen
        ' The panel is added last, so it fills this fixed 250 by 70 client area; FixedToolWindow
        ' stops the user from resizing it.
        Me.ClientSize = New Size(250, 70)
        Me.Controls.Add(ProgressPanel1)
    End Sub

    Public Overrides Sub SetCaption(caption As String)
        ProgressPanel1.Caption = caption
    End Sub

    Public Overrides Sub SetDescription(description As String)
        ' The new text shows at once, since the panel is already on the form.
        ProgressPanel1.Description = description
    End Sub

End Class
End Namespace
