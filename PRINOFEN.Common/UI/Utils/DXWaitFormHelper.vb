' Shows and hides the frmAttendereWaitForm wait form through DevExpress SplashScreenManager.
Imports DevExpress.XtraSplashScreen

Namespace UI.Utils
Public Class DXWaitFormHelper

    Public Shared Sub Mostra()
        SplashScreenManager.ShowForm(GetType(frmAttendereWaitForm))
    End Sub

    Public Shared Sub Nascondi()
        SplashScreenManager.CloseForm()
    End Sub

End Class
End Namespace
