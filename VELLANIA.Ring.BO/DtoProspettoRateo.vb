''' <summary>
''' Flat carrier with no behaviour: document identity, business partner, one row with amount, a
''' competence date range, day counts with two day/value pairs, accounts, a project and distribution
''' rule codes, and an adjustment kind. String properties start as empty text, while numbers and
''' dates start at their type defaults. The class computes none of these values, so day counts and
''' split values must be filled in by the caller.
''' </summary>
Public Class DtoProspettoRateo

#Region "Public Property"

    Public Property IdDto As Integer

    Public Property ObjType As String = ""
    Public Property TipoDoc As String = ""
    Public Property NumeroDoc As Integer
    Public Property DataRegDoc As Date
    Public Property DataDoc As Date
    Public Property IdDocumento As Integer

    Public Property CodiceBP As String = ""
    Public Property RagioneSociale As String = ""

    Public Property NumeroTransazione As Integer

    Public Property TipoRiga As String = ""
    Public Property IdRiga As Integer
    Public Property CodiceArticoloConto As String = ""
    Public Property DescrizioneArticoloConto As String = ""
    Public Property DareAvere As String = ""
    Public Property ImportoRiga As Decimal
    Public Property DataInizioCompetenza As Date
    Public Property DataFineCompetenza As Date
    Public Property GiorniTotali As Integer
    Public Property ImportoGiornaliero As Decimal
    Public Property Giorni1 As Integer
    Public Property Valore1 As Decimal
    Public Property Giorni2 As Integer
    Public Property Valore2 As Decimal
    Public Property Nota As String = ""
    Public Property Conto As String = ""

    Public Property CodiceProgetto As String = ""

    ''' <summary>
    ''' No initializer, so an unset row reads 0, which is Rateo.
    ''' </summary>
    Public Property Tipo As EnTipoRettifica

    Public Property ShortName As String = ""
    Public Property Canceled As String = ""

    ''' <summary>
    ''' Five independent rule codes, each empty until set.
    ''' </summary>
    Public Property CodiceRegolaDistribuzione As String = ""
    Public Property CodiceRegolaDistribuzione2 As String = ""
    Public Property CodiceRegolaDistribuzione3 As String = ""
    Public Property CodiceRegolaDistribuzione4 As String = ""
    Public Property CodiceRegolaDistribuzione5 As String = ""

    ''' <summary>
    ''' A second type and id pair, kept separate from ObjType and IdDocumento.
    ''' </summary>
    Public Property ObjTypeMaster As String = ""
    Public Property IdOggettoMaster As Integer


    ''' <summary>
    ''' Sconosciuto is also the enum's zero, so this default matches an unset value.
    ''' </summary>
    Public Property TipoConto As EnTipoConto = EnTipoConto.Sconosciuto
    Public Property DescrizionePrimaNota As String = ""

    ''' <summary>
    ''' Nothing when no value was assigned.
    ''' </summary>
    Public Property IdFiliale As Integer?

#End Region

#Region "Enumeratore"

    ''' <summary>
    ''' RateoAttivo equals Rateo (0), while RiscontoPassivo and RisconotoAttivo both equal Risconto
    ''' (1), so a stored value can't separate them.
    ''' </summary>
    Public Enum EnTipoRettifica
        Rateo = 0
        Risconto = 1

        RateoAttivo = Rateo
        RiscontoPassivo = Risconto
        RisconotoAttivo = Risconto
    End Enum

    ''' <summary>
    ''' Attivo shares 1 with Costo and Expenses, and Passivo shares 2 with Ricavo and Income, so
    ''' comparisons treat each group as one value.
    ''' </summary>
    Public Enum EnTipoConto
        Sconosciuto = 0
        Costo = 1
        Ricavo = 2
        Altro = 3

        ' Named after OACT.ActType ("I", "E", "N"), or after the side the account is posted to.
        NA = Sconosciuto
        Expenses = Costo
        Attivo = Costo
        Income = Ricavo
        Passivo = Ricavo
        Other = Altro
    End Enum

#End Region

End Class
