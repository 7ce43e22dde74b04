''' <summary>
''' Gives each settlement type one shared instance, created on the first call to GetInstance and
''' returned on every later call. The protected constructors stop other code from creating these
''' objects with New, although subclasses can still call them.
''' </summary>
Public Class LiquidazioneIvaDiGruppoSconosciuta
    Inherits LiquidazioneIvaDiGruppo
    ''' <summary>
    ''' This instance is shared, so every caller gets and changes the same object.
    ''' </summary>
    Private Shared _Istanza As LiquidazioneIvaDiGruppoSconosciuta = Nothing
    Protected Sub New()
    End Sub

    Public Shared Function GetInstance() As LiquidazioneIvaDiGruppoSconosciuta
        If (_Istanza Is Nothing) Then
            _Istanza = New LiquidazioneIvaDiGruppoSconosciuta
        End If
        Return _Istanza
    End Function

End Class

Public Class ParametriLiquidazioneIvaDiGruppoSconosciuti
    Inherits ParametriLiquidazioneIvaDiGruppo
    ''' <summary>
    ''' This instance is shared the same way, so a change made through one GetInstance caller is
    ''' seen by all the others.
    ''' </summary>
    Private Shared _Istanza As ParametriLiquidazioneIvaDiGruppoSconosciuti = Nothing
    Protected Sub New()
    End Sub

    Public Shared Function GetInstance() As ParametriLiquidazioneIvaDiGruppoSconosciuti
        If (_Istanza Is Nothing) Then
            _Istanza = New ParametriLiquidazioneIvaDiGruppoSconosciuti
        End If
        Return _Istanza
    End Function

End Class
