''' <summary>
''' The add-on's installation in the company database: whether its tables are at the version this
''' build needs (the exe's AddonInfo names the same add-on and version).
''' </summary>
Public Class ServiziInstallInfo

    Friend Const NOME_ADDON As String = "Ring"
    Friend Const VERSIONE_DB As Integer = 1073

    Public Shared Function DbUpdatesAvailable() As Boolean
        Return Common.DAL.AddonsDM.UpdatesAvailable(NOME_ADDON, VERSIONE_DB)
    End Function

End Class
