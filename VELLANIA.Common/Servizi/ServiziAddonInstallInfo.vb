Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi
    ''' <summary>
    ''' Each shared method forwards its arguments to the AddonsDM method of the same name and
    ''' returns that result unchanged. No caching or validation is added here.
    ''' </summary>
    Public Class ServiziAddonInstallInfo

        Public Shared Function GetByName(ByVal addonName As String) As AddonInstallInfo
            Return AddonsDM.GetByName(addonName)
        End Function

        ''' <summary>
        ''' The license key string is returned exactly as AddonsDM supplies it.
        ''' </summary>
        Public Shared Function GetChiaveLicenza(ByVal addonName As String) As String
            Return AddonsDM.GetChiaveLicenza(addonName)
        End Function

        Public Shared Function GetNumeroAddons() As Integer
            Return AddonsDM.GetNumeroAddons()
        End Function

        Public Shared Function Exists(ByVal addonName As String) As Boolean
            Return AddonsDM.Exists(addonName)
        End Function

        ''' <summary>
        ''' addonDbVersion is passed through as given; AddonsDM decides how it is compared.
        ''' </summary>
        Public Shared Function UpdatesAvailable(ByVal addonName As String, ByVal addonDbVersion As Integer) As Boolean
            Return AddonsDM.UpdatesAvailable(addonName, addonDbVersion)
        End Function
    End Class

End Namespace
