''' <summary>
''' The add-on's licence check: the installation's key, or the demo period recorded at installation
''' (the date DB upgrade 1019 encrypts with the same key), through the common licence service.
''' </summary>
Public Class ServiziLicenza

    Private Const NOME_ADDON As String = ServiziInstallInfo.NOME_ADDON
    Private Const CHIAVE_INSTALLAZIONE As String = "<KEYER_KEY>"
    Private Const GIORNI_DEMO As Integer = 30

    Public Shared ReadOnly Property ErroreLicenza As String
        Get
            Return Common.Servizi.ServiziLicenza.ErroreLicenza
        End Get
    End Property

    Public Shared ReadOnly Property Demo As Boolean
        Get
            Return Common.Servizi.ServiziLicenza.Demo
        End Get
    End Property

    Public Shared ReadOnly Property GiorniRimanenti As Double
        Get
            Return Common.Servizi.ServiziLicenza.GiorniRimanenti
        End Get
    End Property

    Public Shared Function ControllaLicenza(installationId As String, systemId As String) As Boolean
        Return Common.Servizi.ServiziLicenza.ControllaLicenza(NOME_ADDON, CHIAVE_INSTALLAZIONE, GIORNI_DEMO, installationId, systemId)
    End Function

    Public Shared Function ControllaLicenzaAPI(installationId As String, systemId As String) As Boolean
        Return Common.Servizi.ServiziLicenza.ControllaLicenzaAPI(NOME_ADDON, CHIAVE_INSTALLAZIONE, GIORNI_DEMO, installationId, systemId)
    End Function

End Class
