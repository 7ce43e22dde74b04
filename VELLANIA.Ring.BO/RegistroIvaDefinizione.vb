' Holds the settings of an Iva register as plain properties, including a list of RegistroIvaSerie,
' a Tipo and a reverse-charge category. The constructor sets every string to empty, Series to an
' empty list and both enums to None, so callers can add series and compare strings without null
' checks. No property validates its input, and assigning Series replaces the list object itself.
Imports System.Collections.Generic

Public Class RegistroIvaDefinizione

    ''' <summary>
    ''' Implicit numbering runs the main members from None = 0 to ReverseChargeVendite = 5. The
    ''' aliases below share those values, so Incassi, VenditaEAcquisto and
    ''' IND_STAMPA_COR_VEN_COMPLETI are all 3 and equal IntraCEE in any comparison.
    ''' </summary>
    Public Enum EnumTipo
        None
        Vendite
        Acquisti
        IntraCEE
        ReverseChargeAcquisti
        ReverseChargeVendite

        ' Stored as "V", "A", "I", "Y" and "Z" (DB upgrades 1016 and 1040).
        Nessuno = None
        Vendita = Vendite
        Acquisto = Acquisti
        Incassi = IntraCEE
        VenditaEAcquisto = IntraCEE
        IND_STAMPA_COR_VEN_COMPLETI = IntraCEE
        Autofattura = ReverseChargeAcquisti
        IND_STAMPA_ACQ_DIFFERITI = ReverseChargeAcquisti
        AutofatturaGestitaInRegistroInBase2 = ReverseChargeVendite
        IND_STAMPA_VEN_COMPLETI = ReverseChargeVendite
    End Enum

    ''' <summary>
    ''' Implicit numbering gives None 0, TransazioniUE 1, Autofatture 2, Art74 3 and ReverseCharge
    ''' 4. Art17_6a_bis and Extra_UE both map to 2, so once a value is held in the enum the two
    ''' cannot be told apart.
    ''' </summary>
    Public Enum EnumCategoriaReverseChargeLiquidazioneIva
        None
        TransazioniUE
        Autofatture
        Art74
        ReverseCharge

        ' Stored as "N", "U", "A", "7" and "R" (DB upgrade 1040).
        Nessuna = None
        UE = TransazioniUE
        Art17_6a_bis = Autofatture
        Extra_UE = Autofatture
        Art17_7 = Art74
        MentoSettima = Art74
        Refacture = ReverseCharge
    End Enum

    Private _Codice As String
    Private _Descrizione As String
    Private _Report As String
    Private _UltimaPaginaPrecedente As Integer
    Private _Series As IList(Of RegistroIvaSerie)
    Private _Tipo As EnumTipo
    Private _CategoriaReverseChargeLiquidazioneIva As EnumCategoriaReverseChargeLiquidazioneIva
    Private _TestoAggiuntivoStampa As String
    Private _Obsoleto As Boolean
    Private _DataAttivazione As Nullable(Of DateTime)

    ''' <summary>
    ''' UltimaPaginaPrecedente, Obsoleto and DataAttivazione are not set here and stay at 0, False
    ''' and Nothing; the explicit None assignments match the enums' zero default.
    ''' </summary>
    Public Sub New()
        Codice = ""
        Descrizione = ""
        Report = ""
        Series = New List(Of RegistroIvaSerie)()
        Tipo = EnumTipo.None
        CategoriaReverseChargeLiquidazioneIva = EnumCategoriaReverseChargeLiquidazioneIva.None
        TestoAggiuntivoStampa = ""
    End Sub

#Region " Proprieta "

    Public Property Codice() As String
        Get
            Return Me._Codice
        End Get
        Set(ByVal value As String)
            Me._Codice = value
        End Set
    End Property

    Public Property Descrizione() As String
        Get
            Return Me._Descrizione
        End Get
        Set(ByVal value As String)
            Me._Descrizione = value
        End Set
    End Property

    Public Property Report() As String
        Get
            Return _Report
        End Get
        Set(ByVal value As String)
            _Report = value
        End Set
    End Property

    Public Property UltimaPaginaPrecedente() As Integer
        Get
            Return _UltimaPaginaPrecedente
        End Get
        Set(ByVal value As Integer)
            _UltimaPaginaPrecedente = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy, so calling Add or Remove on the result changes this
    ''' register's series.
    ''' </summary>
    Public Property Series() As IList(Of RegistroIvaSerie)
        Get
            Return Me._Series
        End Get
        Set(ByVal value As IList(Of RegistroIvaSerie))
            Me._Series = value
        End Set
    End Property

    Public Property Tipo() As EnumTipo
        Get
            Return Me._Tipo
        End Get
        Set(ByVal value As EnumTipo)
            Me._Tipo = value
        End Set
    End Property

    Public Property CategoriaReverseChargeLiquidazioneIva() As EnumCategoriaReverseChargeLiquidazioneIva
        Get
            Return Me._CategoriaReverseChargeLiquidazioneIva
        End Get
        Set(ByVal value As EnumCategoriaReverseChargeLiquidazioneIva)
            Me._CategoriaReverseChargeLiquidazioneIva = value
        End Set
    End Property

    Public Property TestoAggiuntivoStampa() As String
        Get
            Return Me._TestoAggiuntivoStampa
        End Get
        Set(ByVal value As String)
            Me._TestoAggiuntivoStampa = value
        End Set
    End Property
    Public Property Obsoleto() As Boolean
        Get
            Return Me._Obsoleto
        End Get
        Set(value As Boolean)
            Me._Obsoleto = value
        End Set
    End Property
    Public Property DataAttivazione() As Nullable(Of DateTime)
        Get
            Return Me._DataAttivazione
        End Get
        Set(value As Nullable(Of DateTime))
            Me._DataAttivazione = value
        End Set
    End Property
#End Region

End Class
