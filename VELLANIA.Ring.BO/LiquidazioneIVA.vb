''' <summary>
''' Periodic VAT settlement. Each component is kept as a separate debit and credit amount, and the
''' totals below are always recomputed from them on read, never stored. Any new component must be
''' added to SommaDebito or SommaCredito, or it will not count.
''' </summary>
Public Class LiquidazioneIVA

#Region "Costanti"

    ''' <summary>
    ''' The value is a public constant, so .NET copies it into every assembly that references it at
    ''' compile time, and changing it means rebuilding those callers as well.
    ''' </summary>
    Public Const NOME_UDO As String = "BRABENEX_LiqIva"

#End Region

#Region "Attributi"

    ''' <summary>
    ''' String fields start as "" so their getters return Nothing only if Nothing is assigned
    ''' explicitly.
    ''' </summary>
    Private _Id As String = ""

    ''' <summary>
    ''' The period is free text with no format check on assignment; any string, including Nothing,
    ''' is stored as given.
    ''' </summary>
    Private _Periodo As String = ""
    ''' <summary>
    ''' Defaults to 0 until assigned, and the setter accepts any integer without checking its range.
    ''' </summary>
    Private _Anno As Integer

    ''' <summary>
    ''' Neither page setter compares the two values, so an initial page greater than the final page
    ''' is stored without complaint.
    ''' </summary>
    Private _PaginaIniziale As Integer
    Private _PaginaFinale As Integer

    'Totale Imposta Debito
    Private _IvaVenditeDebito As Decimal
    ''' <summary>
    ''' Every VAT component from here down to the reverse-charge pair has both a debit and a credit
    ''' field, and both sides are summed separately in SommaDebito and SommaCredito.
    ''' </summary>
    Private _IvaVenditeCredito As Decimal
    ''' <summary>
    ''' Credit-only component with no debit twin; it enters SommaCredito and so lowers the net debt.
    ''' </summary>
    Private _ScissionePagamentiCredito As Decimal
    ''' <summary>
    ''' Deferred sales VAT is kept apart from ordinary sales VAT, but both feed the same sums, so
    ''' moving an amount from one field to the other leaves the totals unchanged.
    ''' </summary>
    Private _IvaVenditeDifferitaDebito As Decimal
    Private _IvaVenditeDifferitaCredito As Decimal
    Private _IvaCorrispettiviDebito As Decimal
    Private _IvaCorrispettiviCredito As Decimal
    ''' <summary>
    ''' Purchase VAT has a debit field too, and SommaDebito includes it, so a value placed here
    ''' raises the debt rather than lowering it.
    ''' </summary>
    Private _IvaAcquistiDebito As Decimal
    Private _IvaAcquistiCredito As Decimal
    Private _IvaAcquistiDifferitaDebito As Decimal
    Private _IvaAcquistiDifferitaCredito As Decimal
    ''' <summary>
    ''' Of all the debit/credit pairs, only the previous-month error pair has setters that keep the
    ''' two sides exclusive; the self-invoice, Art74 and reverse-charge pairs can both hold values
    ''' at once.
    ''' </summary>
    Private _IvaAutofattureCeeDebito As Decimal
    Private _IvaAutofattureCeeCredito As Decimal
    Private _IvaAutofattureDebito As Decimal
    Private _IvaAutofattureCredito As Decimal
    Private _IvaArt74Debito As Decimal
    Private _IvaArt74Credito As Decimal
    Private _IvaReverseChargeDebito As Decimal
    Private _IvaReverseChargeCredito As Decimal
    ''' <summary>
    ''' These two fields are kept mutually exclusive only through the property setters; code that
    ''' writes a field directly skips that rule.
    ''' </summary>
    Private _ErroreMesePrecedenteDebito As Decimal
    Private _ErroreMesePrecedenteCredito As Decimal
    ''' <summary>
    ''' The four carry-over fields from here to AccontoVersatoCredito exist on one side only: three
    ''' credits and one debit, each counted once in its own sum.
    ''' </summary>
    Private _MesePrecedenteCredito As Decimal
    Private _NonPagatoMesePrecedenteDebito As Decimal
    Private _AnnoPrecedenteCredito As Decimal
    Private _AccontoVersatoCredito As Decimal
    ''' <summary>
    ''' Variations are signed only by which field holds them, so a manual increase belongs in
    ''' VariazioniDebito and a decrease in VariazioniCredito.
    ''' </summary>
    Private _VariazioniDebito As Decimal
    Private _VariazioniCredito As Decimal
    ''' <summary>
    ''' The description is free text and is never read by any of the totals.
    ''' </summary>
    Private _DescrizioneVariazioni As String = ""

    ''' <summary>
    ''' Defaults to 0, so ImportoInteresseTrimestraleDebito and the interest part of
    ''' TotaleImpostaDebito stay 0 until a rate is assigned.
    ''' </summary>
    Private _PercInteresseTrimestrale As Decimal
    ''' <summary>
    ''' Stored independently of TotaleImpostaDebito; nothing here compares the amount paid with the
    ''' amount due.
    ''' </summary>
    Private _ImportoPagato As Decimal
    ''' <summary>
    ''' Nullable, where Nothing means no payment date has been recorded.
    ''' </summary>
    Private _DataPagamento As Date?
    ''' <summary>
    ''' The reason, office and payment-method strings are carried along for the caller and take no
    ''' part in any calculation here.
    ''' </summary>
    Private _MotivoPagamento As String = ""
    Private _UfficioImposte As String = ""
    Private _ModalitaPagamento As String = ""

    ''' <summary>
    ''' The initial ceiling and the purchase value together give PlafondResiduo.
    ''' </summary>
    Private _PlafondIniziale As Decimal
    Private _PlafondValoreAcquisti As Decimal
    ''' <summary>
    ''' The two per-group purchase values are stored only; no property here reads them in a
    ''' calculation.
    ''' </summary>
    Private _PlafondValoreAcquistiGruppoIva1 As Decimal
    Private _PlafondValoreAcquistiGruppoIva2 As Decimal

    ''' <summary>
    ''' None (0) is the starting value until a date basis is assigned.
    ''' </summary>
    Private _PlafondDataCalcolo As EnumDataCalcoloPlafond = EnumDataCalcoloPlafond.None

    ''' <summary>
    ''' Free-text warnings; no calculation reads this field.
    ''' </summary>
    Private _Avvisi As String = ""

    ''' <summary>
    ''' Defaults to the registration date basis.
    ''' </summary>
    Private _TipoData As EnumTipoDataIVA = EnumTipoDataIVA.DataRegistrazione

    ''' <summary>
    ''' Debit-only component, added into SommaDebito with no credit counterpart.
    ''' </summary>
    Private _RimborsoCompensazioneDebito As Decimal

#End Region

#Region "Proprietà"

    Public Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            ' No validation, and the same holds for the other plain setters in this region: each
            ' stores the value as given.
            _Id = value
        End Set
    End Property


    Public Property Periodo As String
        Get
            Return _Periodo
        End Get
        Set(value As String)
            _Periodo = value
        End Set
    End Property

    Public Property Anno As Integer
        Get
            Return _Anno
        End Get
        Set(value As Integer)
            _Anno = value
        End Set
    End Property

    Public Property PaginaIniziale As Integer
        Get
            Return _PaginaIniziale
        End Get
        Set(value As Integer)
            _PaginaIniziale = value
        End Set
    End Property

    Public Property PaginaFinale As Integer
        Get
            Return _PaginaFinale
        End Get
        Set(value As Integer)
            _PaginaFinale = value
        End Set
    End Property

    Public Property IvaVenditeDebito As Decimal
        Get
            Return _IvaVenditeDebito
        End Get
        Set(value As Decimal)
            ' Unlike the previous-month error pair, setting one side of this pair does not clear
            ' the other, so a debit of 800 and a credit of 50 are both kept and both counted.
            _IvaVenditeDebito = value
        End Set
    End Property

    Public Property IvaVenditeCredito As Decimal
        Get
            Return _IvaVenditeCredito
        End Get
        Set(value As Decimal)
            _IvaVenditeCredito = value
        End Set
    End Property

    Public Property ScissionePagamentiCredito As Decimal
        Get
            Return _ScissionePagamentiCredito
        End Get
        Set(value As Decimal)
            _ScissionePagamentiCredito = value
        End Set
    End Property

    Public Property IvaVenditeDifferitaDebito As Decimal
        Get
            Return _IvaVenditeDifferitaDebito
        End Get
        Set(value As Decimal)
            _IvaVenditeDifferitaDebito = value
        End Set
    End Property

    Public Property IvaVenditeDifferitaCredito As Decimal
        Get
            Return _IvaVenditeDifferitaCredito
        End Get
        Set(value As Decimal)
            _IvaVenditeDifferitaCredito = value
        End Set
    End Property

    Public Property IvaCorrispettiviDebito As Decimal
        Get
            Return _IvaCorrispettiviDebito
        End Get
        Set(value As Decimal)
            _IvaCorrispettiviDebito = value
        End Set
    End Property

    Public Property IvaCorrispettiviCredito As Decimal
        Get
            Return _IvaCorrispettiviCredito
        End Get
        Set(value As Decimal)
            _IvaCorrispettiviCredito = value
        End Set
    End Property

    Public Property IvaAcquistiDebito As Decimal
        Get
            Return _IvaAcquistiDebito
        End Get
        Set(value As Decimal)
            _IvaAcquistiDebito = value
        End Set
    End Property

    Public Property IvaAcquistiCredito As Decimal
        Get
            Return _IvaAcquistiCredito
        End Get
        Set(value As Decimal)
            _IvaAcquistiCredito = value
        End Set
    End Property

    Public Property IvaAcquistiDifferitaDebito As Decimal
        Get
            Return _IvaAcquistiDifferitaDebito
        End Get
        Set(value As Decimal)
            _IvaAcquistiDifferitaDebito = value
        End Set
    End Property

    Public Property IvaAcquistiDifferitaCredito As Decimal
        Get
            Return _IvaAcquistiDifferitaCredito
        End Get
        Set(value As Decimal)
            _IvaAcquistiDifferitaCredito = value
        End Set
    End Property

    Public Property IvaAutofattureCeeDebito As Decimal
        Get
            Return _IvaAutofattureCeeDebito
        End Get
        Set(value As Decimal)
            _IvaAutofattureCeeDebito = value
        End Set
    End Property

    Public Property IvaAutofattureCeeCredito As Decimal
        Get
            Return _IvaAutofattureCeeCredito
        End Get
        Set(value As Decimal)
            _IvaAutofattureCeeCredito = value
        End Set
    End Property

    Public Property IvaAutofattureDebito As Decimal
        Get
            Return _IvaAutofattureDebito
        End Get
        Set(value As Decimal)
            _IvaAutofattureDebito = value
        End Set
    End Property

    Public Property IvaAutofattureCredito As Decimal
        Get
            Return _IvaAutofattureCredito
        End Get
        Set(value As Decimal)
            _IvaAutofattureCredito = value
        End Set
    End Property

    Public Property IvaArt74Debito As Decimal
        Get
            Return _IvaArt74Debito
        End Get
        Set(value As Decimal)
            _IvaArt74Debito = value
        End Set
    End Property

    Public Property IvaArt74Credito As Decimal
        Get
            Return _IvaArt74Credito
        End Get
        Set(value As Decimal)
            _IvaArt74Credito = value
        End Set
    End Property

    Public Property IvaReverseChargeDebito As Decimal
        Get
            Return _IvaReverseChargeDebito
        End Get
        Set(value As Decimal)
            _IvaReverseChargeDebito = value
        End Set
    End Property

    Public Property IvaReverseChargeCredito As Decimal
        Get
            Return _IvaReverseChargeCredito
        End Get
        Set(value As Decimal)
            _IvaReverseChargeCredito = value
        End Set
    End Property

    Public Property ErroreMesePrecedenteDebito As Decimal
        Get
            Return _ErroreMesePrecedenteDebito
        End Get
        Set(value As Decimal)
            _ErroreMesePrecedenteDebito = value
            ' Setting a nonzero debit clears the credit, so at most one side of the previous-month
            ' error holds a value. Setting zero leaves the other side untouched. The last nonzero
            ' assignment wins: debit 10 followed by credit 5 leaves debit 0 and credit 5.
            If _ErroreMesePrecedenteDebito <> 0 Then _ErroreMesePrecedenteCredito = 0
        End Set
    End Property

    Public Property ErroreMesePrecedenteCredito As Decimal
        Get
            Return _ErroreMesePrecedenteCredito
        End Get
        Set(value As Decimal)
            _ErroreMesePrecedenteCredito = value
            ' Mirror of the debit setter. A nonzero credit clears the debit so the error is never
            ' counted on both sides.
            If _ErroreMesePrecedenteCredito <> 0 Then _ErroreMesePrecedenteDebito = 0
        End Set
    End Property

    Public Property MesePrecedenteCredito As Decimal
        Get
            Return _MesePrecedenteCredito
        End Get
        Set(value As Decimal)
            _MesePrecedenteCredito = value
        End Set
    End Property

    Public Property NonPagatoMesePrecedenteDebito As Decimal
        Get
            Return _NonPagatoMesePrecedenteDebito
        End Get
        Set(value As Decimal)
            _NonPagatoMesePrecedenteDebito = value
        End Set
    End Property

    Public Property AnnoPrecedenteCredito As Decimal
        Get
            Return _AnnoPrecedenteCredito
        End Get
        Set(value As Decimal)
            _AnnoPrecedenteCredito = value
        End Set
    End Property

    Public Property AccontoVersatoCredito As Decimal
        Get
            Return _AccontoVersatoCredito
        End Get
        Set(value As Decimal)
            _AccontoVersatoCredito = value
        End Set
    End Property

    Public Property VariazioniDebito As Decimal
        Get
            Return _VariazioniDebito
        End Get
        Set(value As Decimal)
            _VariazioniDebito = value
        End Set
    End Property

    Public Property VariazioniCredito As Decimal
        Get
            Return _VariazioniCredito
        End Get
        Set(value As Decimal)
            _VariazioniCredito = value
        End Set
    End Property

    Public Property DescrizioneVariazioni As String
        Get
            Return _DescrizioneVariazioni
        End Get
        Set(value As String)
            _DescrizioneVariazioni = value
        End Set
    End Property

    Public Property RimborsoCompensazioneDebito As Decimal
        Get
            Return _RimborsoCompensazioneDebito
        End Get
        Set(value As Decimal)
            _RimborsoCompensazioneDebito = value
        End Set
    End Property

    ''' <summary>
    ''' Only NonPagatoMesePrecedenteDebito and RimborsoCompensazioneDebito have no credit
    ''' counterpart in these totals. Interest is not included here.
    ''' </summary>
    Public ReadOnly Property SommaDebito As Decimal
        Get
            ' Thirteen fields are summed, and the sum is recomputed on every read. Example:
            ' IvaVenditeDebito 1000, IvaReverseChargeDebito 200 and NonPagatoMesePrecedenteDebito
            ' 50 give 1250. Decimal addition raises an OverflowException if the sum exceeds the
            ' Decimal range.
            Return IvaVenditeDebito _
                + IvaVenditeDifferitaDebito _
                + IvaCorrispettiviDebito _
                + IvaAcquistiDebito _
                + IvaAcquistiDifferitaDebito _
                + IvaAutofattureCeeDebito _
                + IvaAutofattureDebito _
                + IvaArt74Debito _
                + IvaReverseChargeDebito _
                + ErroreMesePrecedenteDebito _
                + NonPagatoMesePrecedenteDebito _
                + VariazioniDebito _
                + RimborsoCompensazioneDebito
        End Get
    End Property

    ''' <summary>
    ''' MesePrecedenteCredito, AnnoPrecedenteCredito, AccontoVersatoCredito and
    ''' ScissionePagamentiCredito appear only on this side and reduce the net debt.
    ''' </summary>
    Public ReadOnly Property SommaCredito As Decimal
        Get
            ' Fifteen fields are summed. An amount entered on both sides cancels out in the net
            ' figures: a reverse-charge debit of 200 with a reverse-charge credit of 200 adds 200
            ' here and 200 to SommaDebito, leaving the net debt unchanged.
            Return IvaVenditeCredito _
                + IvaVenditeDifferitaCredito _
                + IvaCorrispettiviCredito _
                + IvaAcquistiCredito _
                + IvaAcquistiDifferitaCredito _
                + IvaAutofattureCeeCredito _
                + IvaAutofattureCredito _
                + IvaArt74Credito _
                + IvaReverseChargeCredito _
                + ErroreMesePrecedenteCredito _
                + MesePrecedenteCredito _
                + AnnoPrecedenteCredito _
                + AccontoVersatoCredito _
                + VariazioniCredito _
                + ScissionePagamentiCredito
        End Get
    End Property

    ''' <summary>
    ''' Expressed as a percentage: 1 means 1%, not 0.01.
    ''' </summary>
    Public Property PercInteresseTrimestrale As Decimal
        Get
            ' The stored value is returned as is; the division by 100 happens only in
            ' ImportoInteresseTrimestraleDebito.
            Return _PercInteresseTrimestrale
        End Get
        Set(value As Decimal)
            _PercInteresseTrimestrale = value
        End Set
    End Property

    Public ReadOnly Property ImportoInteresseTrimestraleDebito As Decimal
        Get
            ' Interest applies only to a positive net debt and is zero whenever credits cover
            ' debits. Example: a net debt of 1000 at 1.5 gives 15. Math.Round with only a digit
            ' count rounds halves to even, at 6 decimals.
            Return Math.Round(Me.TotaleImpostaDebitoSenzaInteresse * _PercInteresseTrimestrale / 100, 6)
        End Get
    End Property

    Private ReadOnly Property TotaleImpostaDebitoSenzaInteresse As Decimal
        Get
            ' Both sums are rebuilt from the fields here, so the result always reflects the
            ' current component values.
            Dim result As Decimal = Me.SommaDebito - Me.SommaCredito
            ' Clamped at zero. Debits of 300 against credits of 500 give 0 here, and the 200 shows
            ' up in TotaleImpostaCredito instead.
            Return If(result > 0, result, 0)
        End Get
    End Property

    ''' <summary>
    ''' Example: debits 1300 and credits 300 give a net debt of 1000, and at a rate of 1.5 the
    ''' interest is 15, for a total of 1015.
    ''' </summary>
    Public ReadOnly Property TotaleImpostaDebito As Decimal
        Get
            ' Net debt plus the quarterly interest computed on it. When there is no net debt, both
            ' parts are zero.
            Dim result As Decimal = Me.TotaleImpostaDebitoSenzaInteresse + Me.ImportoInteresseTrimestraleDebito
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Example: debits 300 and credits 500 give 200 here and 0 in TotaleImpostaDebito; with debits
    ''' 500 and credits 300, this returns 0.
    ''' </summary>
    Public ReadOnly Property TotaleImpostaCredito As Decimal
        Get
            ' Clamped at zero and carries no interest. At most one of TotaleImpostaDebito and
            ' TotaleImpostaCredito is nonzero, and both are zero when the sums are equal.
            Dim result As Decimal = Me.SommaCredito - Me.SommaDebito
            Return If(result > 0, result, 0)
        End Get
    End Property

    Public Property ImportoPagato As Decimal
        Get
            Return _ImportoPagato
        End Get
        Set(value As Decimal)
            _ImportoPagato = value
        End Set
    End Property

    Public Property DataPagamento As Date?
        Get
            Return _DataPagamento
        End Get
        Set(value As Date?)
            ' Assigning Nothing clears the recorded date; HasValue on the result tells the caller
            ' whether a date is present.
            _DataPagamento = value
        End Set
    End Property

    Public Property MotivoPagamento As String
        Get
            Return _MotivoPagamento
        End Get
        Set(value As String)
            _MotivoPagamento = value
        End Set
    End Property

    Public Property UfficioImposte As String
        Get
            Return _UfficioImposte
        End Get
        Set(value As String)
            _UfficioImposte = value
        End Set
    End Property

    Public Property ModalitaPagamento As String
        Get
            Return _ModalitaPagamento
        End Get
        Set(value As String)
            _ModalitaPagamento = value
        End Set
    End Property

    Public Property PlafondIniziale As Decimal
        Get
            Return _PlafondIniziale
        End Get
        Set(value As Decimal)
            ' The initial ceiling has no sign or range check; a negative value makes
            ' PlafondResiduo negative even with no purchases.
            _PlafondIniziale = value
        End Set
    End Property

    Public Property PlafondValoreAcquisti As Decimal
        Get
            Return _PlafondValoreAcquisti
        End Get
        Set(value As Decimal)
            ' Raising this value lowers PlafondResiduo one for one, because the residual is
            ' recomputed on every read.
            _PlafondValoreAcquisti = value
        End Set
    End Property

    Public ReadOnly Property PlafondResiduo As Decimal
        Get
            ' Not clamped. An initial 50000 with purchases of 62000 gives -12000.
            ' PlafondValoreAcquistiGruppoIva1 and PlafondValoreAcquistiGruppoIva2 are not
            ' subtracted.
            Return _PlafondIniziale - PlafondValoreAcquisti
        End Get
    End Property

    ''' <summary>
    ''' This field takes no part in PlafondResiduo, so assigning it changes no computed value in
    ''' this class.
    ''' </summary>
    Public Property PlafondValoreAcquistiGruppoIva1 As Decimal
        Get
            Return _PlafondValoreAcquistiGruppoIva1
        End Get
        Set(value As Decimal)
            _PlafondValoreAcquistiGruppoIva1 = value
        End Set
    End Property

    Public Property PlafondValoreAcquistiGruppoIva2 As Decimal
        Get
            Return _PlafondValoreAcquistiGruppoIva2
        End Get
        Set(value As Decimal)
            _PlafondValoreAcquistiGruppoIva2 = value
        End Set
    End Property

    Public Property PlafondDataCalcolo As EnumDataCalcoloPlafond
        Get
            Return _PlafondDataCalcolo
        End Get
        Set(value As EnumDataCalcoloPlafond)
            ' The setter stores any value of the enum's underlying integer type, including values
            ' that match no named member, because VB allows such a cast.
            _PlafondDataCalcolo = value
        End Set
    End Property

    Public Property Avvisi As String
        Get
            Return _Avvisi
        End Get
        Set(value As String)
            ' Stored as given; a warning set here stays until it is overwritten.
            _Avvisi = value
        End Set
    End Property

    Public Property TipoData As EnumTipoDataIVA
        Get
            Return _TipoData
        End Get
        Set(value As EnumTipoDataIVA)
            ' Holds the date basis for VAT, stored separately from PlafondDataCalcolo; neither
            ' setter touches the other.
            _TipoData = value
        End Set
    End Property

#End Region

#Region "Enumerazioni"

    ''' <summary>
    ''' The values are explicit. None = 0 is also what an unassigned variable of this type holds.
    ''' </summary>
    Public Enum EnumDataCalcoloPlafond
        ''' <summary>
        ''' Only three distinct values exist; every later member is an alias for one of them.
        ''' </summary>
        None = 0
        DataRegistrazione = 1
        DataDocumento = 2

        ' Stored as "R" (posting date) and "D" (document date).
        NessunValore = None
        ''' <summary>
        ''' NessunValore, Sconosciuta and NonImpostata compare equal to None and to each other,
        ''' because enum comparison uses the underlying number. Enum.ToString on such a value
        ''' returns one of the names sharing it, and .NET does not specify which one.
        ''' </summary>
        Sconosciuta = None
        NonImpostata = None
        Registrazione = DataRegistrazione
        ''' <summary>
        ''' Registrazione and UltimoRispostoMesePrecedente both equal DataRegistrazione (1), so a
        ''' Select Case with separate branches for them reaches only the first matching branch.
        ''' </summary>
        UltimoRispostoMesePrecedente = DataRegistrazione
        Documento = DataDocumento
        ''' <summary>
        ''' Documento and UltimoDichiarato both equal DataDocumento (2), so parsing either name with
        ''' Enum.Parse gives the same value as DataDocumento.
        ''' </summary>
        UltimoDichiarato = DataDocumento
    End Enum

#End Region

End Class
