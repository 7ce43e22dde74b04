' Holds one company's parameters for the group VAT settlement. These are its role in the group,
' the credit and last page number carried over from before, and a list of controlled companies,
' each with its database name, credentials and membership dates.
Imports System
Imports System.Collections.Generic

''' <summary>
''' Class ParametriLiquidazioneIvaDiGruppo Mapped on table RB_ParLiquidazioneIvaDiGruppo.
''' UDO BRABENEX_PaLiIvaGr
''' </summary>
Public Class ParametriLiquidazioneIvaDiGruppo

    Public Shadows Const CODICE_UDO As String = "BRABENEX_PaLiIvaGr"

    Public Property Id As String = ""
    ''' <summary>
    ''' Defaults to NonPartecipante, which is the enum's zero value.
    ''' </summary>
    Public Property TipoSocieta As EnTipoSocieta = EnTipoSocieta.NonPartecipante
    Public Property CreditoPrecedente As Decimal
    Public Property UltimaPaginaPrecedente As Integer

    Public Enum EnTipoSocieta
        NonPartecipante = 0
        Controllata = 1
        Controllante = 2
    End Enum

    ''' <summary>
    ''' Dettaglio Società
    ''' </summary>
    Public Class SocietaControllata

        Public Property NomeDatabase As String = ""
        Public Property CodiceUtenteB1 As String = ""
        Public Property PasswordB1 As String
        ''' <summary>
        ''' Both dates are non-nullable, so a date that was never set is Date.MinValue rather than
        ''' empty.
        ''' </summary>
        Public Property DataInizioAdesione As Date
        Public Property DataFineAdesione As Date

    End Class

    ''' <summary>
    ''' Starts as an empty list, so callers can loop over it without a null check.
    ''' </summary>
    Public Property SocietaControllate As IList(Of SocietaControllata) = New List(Of SocietaControllata)

End Class
