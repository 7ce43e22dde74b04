' Ties a Serie number to a reverse-charge selection mode, which starts at None.
Imports System.Xml.Serialization
Imports System

Public Class RegistroIvaSerie

    Public Property Serie As Integer

    Public Enum EnumModoSelezioneReverseCharge
        None
        SoloReverseCharge

        ' Stored as "S" (only the reverse-charge rows of the series) or anything else.
        NessunaSelezione = None
        MostraSelezione = SoloReverseCharge
        Sollecita = SoloReverseCharge
    End Enum

    ''' <summary>
    ''' This field backs ModoSelezioneReverseCharge; the aliases MostraSelezione and Sollecita both
    ''' equal SoloReverseCharge, whose value is 1.
    ''' </summary>
    Private _RegistrazioneRetroattiva As EnumModoSelezioneReverseCharge = EnumModoSelezioneReverseCharge.None
    Public Property ModoSelezioneReverseCharge As EnumModoSelezioneReverseCharge
        Get
            Return _RegistrazioneRetroattiva
        End Get
        Set(ByVal value As EnumModoSelezioneReverseCharge)
            _RegistrazioneRetroattiva = value
        End Set
    End Property

End Class
