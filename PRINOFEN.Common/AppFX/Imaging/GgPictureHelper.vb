Namespace AppFX.Imaging
''' <summary>
''' Registers the imaging toolkit's licence key, taken from the setting GdPictureLicenseKey.
''' </summary>
Public Class GgPictureHelper

    Public Shared Sub RegisterKey()
        Dim lm As New GdPicture14.LicenseManager
        lm.RegisterKEY(My.Settings.GdPictureLicenseKey)
    End Sub

End Class
End Namespace
