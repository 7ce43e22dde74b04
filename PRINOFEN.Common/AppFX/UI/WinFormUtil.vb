Imports System.Drawing
Imports System.Windows.Forms

Namespace AppFX.UI
    Public Class WinFormUtil

        ''' <summary>
        ''' Carica al avvio da file di settings il posizionamento, lo stato e la dimensione della finestra
        ''' </summary>
        ''' <param name="frm">Form</param>
        ''' <param name="windowState">Stato</param>
        ''' <param name="location">Posizione</param>
        ''' <param name="size">Dimensione</param>
        Public Shared Sub LoadFormSettings(ByVal frm As Form, ByVal windowState As FormWindowState, ByVal location As Point, ByVal size As Size)
            'Note that we set the WindowState, not the bounds
            If windowState <> FormWindowState.Minimized Then
                ' A saved Minimized state is never applied, so the form never opens minimized.
                frm.WindowState = windowState
            End If
            'If we are not maximized, apply the other settings
            If windowState = FormWindowState.Normal Then
                'We test the bounds and some pixels into the form 
                'to see if it would be found on the screen
                Dim wa As Rectangle = Screen.FromControl(frm).WorkingArea
                ' Location is used only if the form's centre lies within the virtual screen width
                ' and the working-area height. Example: X=1800 with width 400 needs 2000 <= width,
                ' so it fails on 1920. Only the right and bottom are tested.
                If SystemInformation.VirtualScreen.Width >= location.X + (size.Width / 2.0) And _
                   wa.Height >= location.Y + (size.Height / 2.0) Then
                    'Set any remaining settings
                    frm.Location = location
                End If

                'now set the size (maybe changing height/width)
                frm.Size = size
            End If
        End Sub

        ''' <summary>
        ''' Salva al termine su file di settings il posizionamento, lo stato e la dimensione della finestra
        ''' </summary>
        ''' <param name="frm">Form</param>
        ''' <param name="windowState">Stato</param>
        ''' <param name="location">Posizione</param>
        ''' <param name="size">Dimensione</param>
        Public Shared Sub SaveFormSettings(ByVal frm As Form, ByRef windowState As FormWindowState, ByRef location As Point, ByRef size As Size)
            ' The state is always saved, but bounds only in Normal. A maximized or minimized form
            ' keeps the restored bounds from the last time it was Normal.
            windowState = frm.WindowState
            'Ignore normal state variances if we are in another state
            If frm.WindowState = FormWindowState.Normal Then
                location = frm.Location
                size = frm.Size
            End If
        End Sub

        ''' <summary>
        ''' Centres on the screen holding the form, using the working area so the taskbar is
        ''' excluded.
        ''' </summary>
        Public Shared Sub CenterFormInScreen(frm As Form)
            'http://www.xtremevbtalk.com/showthread.php?t=133798
            Dim wa = Screen.FromControl(frm).WorkingArea
            ' Integer division. Example: a working area 1920 wide at Left 0 with a form 800 wide
            ' gives x = 560.
            Dim x As Integer = (wa.Width - frm.Width) \ 2 + wa.Left
            Dim y As Integer = (wa.Height - frm.Height) \ 2 + wa.Top
            frm.Location = New Point(x, y)
        End Sub

    End Class
End Namespace
