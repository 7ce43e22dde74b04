''' <summary>
''' Caches settings of the connected SAP Business One company in shared read-only properties. Load
''' first records whether the database server is HANA. It then has B1Params read the company
''' service's admin info (local currency, purchase accounting flag, amount decimals, branches) and
''' company info (version, name). The values keep their defaults, such as an empty currency, until
''' Load runs on an open connection.
''' </summary>
Public Class Context

    Private Shared _IsHana As Boolean

    Public Class B1Params

        Public Shared ReadOnly Property DivisaLocale As String = ""

        Public Shared ReadOnly Property UtilizzareSistemaRegistrazioneContiAcquisti As Boolean
        Public Shared ReadOnly Property DecimaliImporti As Integer
        Public Shared ReadOnly Property FilialiMultipleAttive As Boolean

        Public Shared ReadOnly Property B1AppVersion As Integer
        Public Shared ReadOnly Property NomeAzienda As String

        Friend Shared Sub Load()
            Dim sc = AddOn.Company.GetCompanyService()
            Dim ai = sc.GetAdminInfo()
            Dim cm = sc.GetCompanyInfo()
            _DivisaLocale = ai.LocalCurrency
            ' tYES gives True, and any other value gives False.
            _UtilizzareSistemaRegistrazioneContiAcquisti = IIf(ai.UsePASystem = SAPbobsCOM.BoYesNoEnum.tYES, True, False)
            _DecimaliImporti = ai.TotalsAccuracy
            _FilialiMultipleAttive = ai.EnableBranches = SAPbobsCOM.BoYesNoEnum.tYES
            _B1AppVersion = cm.Version
            _NomeAzienda = cm.CompanyName
       End Sub
    End Class

    Public Shared ReadOnly Property IsHana As Boolean
        Get
            Return _IsHana
        End Get
    End Property

    Public Shared Sub Load()
        _IsHana = (AddOn.Company.DbServerType = SAPbobsCOM.BoDataServerTypes.dst_HANADB)
        B1Params.Load()
    End Sub


End Class
