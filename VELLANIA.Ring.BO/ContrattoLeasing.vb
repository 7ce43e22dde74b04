''' <summary>
''' Holds the data of one leasing contract and derives from it daily deductible instalment amounts,
''' non-deductible VAT on instalments, a daily flat-rate interest and yearly depreciation. The
''' derived properties build on each other: the instalment amounts with non-deductible VAT feed both
''' the daily deductible amount with VAT and ValoreRateizzato, which in turn feeds
''' InteresseForfettarioGiornaliero. Every daily figure divides by NumeroGiorni, the inclusive day
''' count from DataInizio to DataFineContratto. Iva must be set, or loaded by a subclass, before the
''' VAT-dependent values are read; while it is Nothing they add no VAT.
''' </summary>
Public Class ContrattoLeasing

    Public Enum EnPeriodicita
        None = 0
        Mensile = 1
        Trimestrale = 2
        Annuale = 3

        Nessuna = None
    End Enum

    Public Property Id As String = ""
    Public Property CodiceBP As String = ""
    Public Property NumeroContratto As String = ""
    Public Property Descrizione As String = ""
    Public Property ValoreBene As Decimal
    Public Property ValoreContratto As Decimal
    ''' <summary>
    ''' With the default None, NumeroRateAnnuali throws until a real periodicity is set.
    ''' </summary>
    Public Property Periodicita As EnPeriodicita = EnPeriodicita.None
    Public Property DataContratto As Date
    Public Property DataFineContratto As Date
    Public Property DataInizio As Date
    Public Property NumeroRatePeriodiche As Integer
    Public Property NumeroTotaleRate As Integer
    Public Property ImportoCanoneAnticipato As Decimal
    Public Property ImportoCanonePeriodico As Decimal
    Public Property CodiceIva As String = ""
    Public Property IdBanca As Integer
    Public Property ContoLeasing As String
    Public Property NumeroRatePrimoAnno As Integer
    ''' <summary>
    ''' While this is Nothing, CalcolaIvaIndetraibile returns 0, so the amounts "with non-deductible
    ''' VAT" equal the plain ones.
    ''' </summary>
    Public Overridable Property Iva As SAPbobsCOM.VatGroups
    ''' <summary>
    ''' Set by a subclass that loads Iva on first read, once it has found the VAT code.
    ''' </summary>
    Protected Property IvaLoaded As Boolean
    Public Property CodiceFornitoreBene As String = ""
    Public Property MatricolaBene As String = ""
    Public Property ContoImmobilizzazione As String = ""
    Public Property Note As String = ""
    Public Property DataRiscatto As Date
    Public Property ValoreRiscatto As Decimal
    Public Property GiornoAddebito As Integer
    Public Property AssicurazioneCompresa As Boolean
    Public Property DescrizioneAssicurazione As String = ""
    Public Property NumeroLibroCespite As String = ""
    Public Property NumeroLibroCespiteOfficina As String = ""
    Public Property AliquotaAmmortamento As Decimal
    Public Property AliquotaAmmortamentoPrimoAnno As Decimal
    Public Property ContrattoConcluso As Boolean
    ''' <summary>
    ''' Sums the advance payment and all periodic instalments and spreads them over the contract
    ''' days. For example, an advance of 1000 and 35 instalments of 500 give 18500; over 1096 days
    ''' that is 16.8795, rounded to 16.88.
    ''' </summary>
    Public ReadOnly Property CanoneDeducibileGiornaliero() As Decimal
        Get
            Dim canoneDeducibileGiornaliero_ As Decimal = 0
            ' NumeroTotaleRate only guards here; the sum below uses NumeroRatePeriodiche.
            ' NumeroGiorni is 0 when the end date is the day before the start.
            If NumeroTotaleRate = 0 OrElse Me.NumeroGiorni = 0 Then
                Return 0
            End If

            canoneDeducibileGiornaliero_ = ImportoCanoneAnticipato + ImportoCanonePeriodico * NumeroRatePeriodiche
            canoneDeducibileGiornaliero_ = canoneDeducibileGiornaliero_ / Me.NumeroGiorni


            Return Math.Round(canoneDeducibileGiornaliero_, 2)
        End Get
    End Property

    ''' <summary>
    ''' Counts both ends: 1 Jan 2020 to 31 Dec 2022 is 1095 days apart, so this returns 1096.
    ''' </summary>
    Private ReadOnly Property NumeroGiorni As Integer
        Get
            Return Convert.ToInt32((DataFineContratto - DataInizio).Days) + 1
        End Get
    End Property

    ''' <summary>
    ''' Instalments per year for the three real periodicities.
    ''' </summary>
    Public ReadOnly Property NumeroRateAnnuali As Integer
        Get

            Select Case Periodicita
                Case EnPeriodicita.Mensile
                    Return 12
                Case EnPeriodicita.Trimestrale
                    Return 4
                Case EnPeriodicita.Annuale
                    Return 1
            End Select

            ' Reached for None (also named Nessuna) or any value outside the enum.
            Throw New ApplicationException("Impossibile determinare il numero di rate annuali.")

        End Get
    End Property

    Public ReadOnly Property ImportoCanoneAnticipatoConIvaIndetraibile() As Decimal
        Get
            Return Me.ImportoCanoneAnticipato + Me.CalcolaIvaIndetraibile(Me.ImportoCanoneAnticipato)
        End Get
    End Property

    Public ReadOnly Property ImportoCanonePeriodicoConIvaIndetraibile() As Decimal
        Get
            Return Me.ImportoCanonePeriodico + Me.CalcolaIvaIndetraibile(Me.ImportoCanonePeriodico)
        End Get
    End Property

    Public ReadOnly Property CanoneDeducibileGiornalieroConIvaIndetraibile() As Decimal
        Get
            Dim canoneDeducibileGiornaliero_ As Decimal = 0
            If NumeroTotaleRate = 0 OrElse Me.NumeroGiorni = 0 Then
                Return 0
            End If

            canoneDeducibileGiornaliero_ = Me.ImportoCanoneAnticipatoConIvaIndetraibile + Me.ImportoCanonePeriodicoConIvaIndetraibile * NumeroRatePeriodiche
            canoneDeducibileGiornaliero_ = canoneDeducibileGiornaliero_ / Me.NumeroGiorni


            Return Math.Round(canoneDeducibileGiornaliero_, 2)
        End Get
    End Property

    ''' <summary>
    ''' Applies the VAT rate, rounds to cents, then takes the NonDeduct percentage of that and
    ''' rounds again. For example, 1000 at 22% gives 220.00, and with NonDeduct 60 the result is
    ''' 132.00.
    ''' </summary>
    Private Function CalcolaIvaIndetraibile(imponibile As Decimal) As Decimal
        If Iva Is Nothing Then
            Return 0
        End If

        Return Math.Round(Math.Round((imponibile * CDec(Iva.VatGroups_Lines.Rate)) / 100, 2) * CDec(Iva.NonDeduct) / 100, 2)
    End Function

    'Valore bene - ImportoCanoneAnticipatoConIvaIndetraibile
    Public ReadOnly Property ValoreRateizzato() As Decimal
        Get
            Return Me.ValoreBene - Me.ImportoCanoneAnticipatoConIvaIndetraibile
        End Get
    End Property

    ''' <summary>
    ''' The periodic instalments plus the buyout value, minus the financed value, spread over the
    ''' contract days and left unrounded. For example, with ValoreBene 17000, an advance of 1000 and
    ''' no VAT, the financed value is 16000. Then 35 × 500 + 1000 − 16000 = 2500, and 2500 over 1096
    ''' days is about 2.281.
    ''' </summary>
    Public ReadOnly Property InteresseForfettarioGiornaliero() As Decimal
        Get
            Dim res As Decimal = Me.ValoreRateizzato()
            res = ((Me.ImportoCanonePeriodico * Me.NumeroRatePeriodiche + Me.ValoreRiscatto) - res) / Me.NumeroGiorni
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Uses the first-year rate only for the calendar year of DataInizio. For example, ValoreBene
    ''' 20000 at 20% gives 4000.00.
    ''' </summary>
    Public Function CalcolaImportoAmmortamento(anno As Integer) As Decimal
        Dim aliquota As Decimal

        If Me.DataInizio.Year = anno Then
            aliquota = Me.AliquotaAmmortamentoPrimoAnno
        Else
            aliquota = Me.AliquotaAmmortamento
        End If

        Return Math.Round((Me.ValoreBene * (aliquota / 100)), 2)
    End Function

    ''' <summary>
    ''' Adds the yearly amounts from the start year through annoFinale inclusive, and returns 0 when
    ''' annoFinale is before the start year. For example, a start in 2020, annoFinale 2022, rates of
    ''' 10% then 20% and ValoreBene 20000 give 2000 + 4000 + 4000 = 10000.
    ''' </summary>
    Public Function CalcolaImportoAmmortamentoFinoAdAnno(annoFinale As Integer) As Decimal
        Dim importo As Decimal

        If annoFinale >= Me.DataInizio.Year Then
            For anno As Integer = Me.DataInizio.Year To annoFinale
                importo = importo + Me.CalcolaImportoAmmortamento(anno)
            Next
        End If

        Return importo
    End Function
End Class
