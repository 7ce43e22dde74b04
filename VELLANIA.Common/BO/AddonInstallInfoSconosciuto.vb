Namespace BO
    ''' <summary>
    ''' Declares no members of its own; all state and behaviour come from AddonInstallInfo.
    ''' </summary>
    Public Class AddonInstallInfoSconosciuto
        Inherits AddonInstallInfo
    End Class
End Namespace
