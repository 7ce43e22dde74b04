Imports VELLANIA.Ring.BO

''' <summary>
''' What the add-on's services share for one company: the company connection, the ERP's parameters
''' (IsHana, B1Params, from the base class) and the add-on's settings.
''' </summary>
Public Class Context
    Inherits Common.Context

    Public Const NazioneItalia As String = "IT"

    Private Shared _RingParams As New Parametri
    Private Shared _ParametriLiquidazioneIvaDiGruppo As ParametriLiquidazioneIvaDiGruppo

    ''' <summary>
    ''' The company every service and data class works on: the add-on's connection and the data
    ''' layer's are set together.
    ''' </summary>
    Public Shared Sub InitializeCompany(company As SAPbobsCOM.Company)
        Common.AddOn.InitializeCompany(company)
        Common.DAL.DataContextBase.Initialize(company)
    End Sub

    Public Shared ReadOnly Property Company As SAPbobsCOM.Company
        Get
            Return Common.AddOn.GetCompany()
        End Get
    End Property

    ''' <summary>
    ''' Reads the ERP's own parameters only, so it may run before the add-on's tables are checked.
    ''' </summary>
    Public Shared Shadows Sub Load()
        Common.Context.Load()
        ' Errors are logged in the add-on's exceptions table (DB upgrade 1001) once it exists.
        Common.Servizi.ServiziLog.SetTabellaEccezioni("@BRABENEX_RINGECCEZ")
    End Sub

    ''' <summary>
    ''' The add-on's settings as LoadRingParams or SetRingParams left them.
    ''' </summary>
    Public Shared ReadOnly Property RingParams As Parametri
        Get
            Return _RingParams
        End Get
    End Property

    Public Shared Sub LoadRingParams()
        _RingParams = DAL.ParametriDM.CaricaParametri()
        _ParametriLiquidazioneIvaDiGruppo = Nothing
    End Sub

    Public Shared Sub SetRingParams(parametri As Parametri)
        _RingParams = parametri
    End Sub

    ''' <summary>
    ''' Read on first use after each load of the settings.
    ''' </summary>
    Public Shared ReadOnly Property ParametriLiquidazioneIvaDiGruppo As ParametriLiquidazioneIvaDiGruppo
        Get
            If _ParametriLiquidazioneIvaDiGruppo Is Nothing Then LoadParametriLiquidazioneIvaDiGruppo()
            Return _ParametriLiquidazioneIvaDiGruppo
        End Get
    End Property

    Public Shared Sub LoadParametriLiquidazioneIvaDiGruppo()
        _ParametriLiquidazioneIvaDiGruppo = DAL.ParametriLiquidazioneIvaDiGruppoDM.GetParametri()
    End Sub

    ''' <summary>
    ''' Release 10.0 and later of the ERP (version numbers from 1000000; 9.3 is 930xxx).
    ''' </summary>
    Public Shared ReadOnly Property IsSAP10 As Boolean
        Get
            Return B1Params.B1AppVersion >= 1000000
        End Get
    End Property

End Class
