Imports VELLANIA.Ring.BO

''' <summary>
''' One module (period) of the periodic VAT settlement communication: the lines VP2-VP14 of a month or quarter,
''' filled from its VAT settlement (ServiziComunicazioneLiquidazioneIva.Elabora) and edited in frmComunicazioneLiquidazioneIva.
''' VP8, VP14 are worked out from the other lines.
''' </summary>
Public Class ComunicazioneLiquidazioneIvaModulo
    Public Property CodicePeriodo As String
    Public Property TipoData As EnumTipoDataIVA

    ''' <summary>VP2, VP3: taxable amounts of sales and purchases.</summary>
    Public Property TotaleOperazioniAttive As Decimal
    Public Property TotaleOperazioniPassive As Decimal
    ''' <summary>VP4, VP5: VAT due on sales and VAT deducted on purchases.</summary>
    Public Property IvaEsigibile As Decimal
    Public Property IvaDetratta As Decimal
    ''' <summary>VP6: VP4 - VP5 as a debit or as a credit.</summary>
    Public Property IvaDovuta As Decimal
    Public Property IvaCredito As Decimal
    ''' <summary>VP7: debit of the previous period left unpaid.</summary>
    Public Property DebitoPrecedente As Decimal
    ''' <summary>Credit of the previous period already refunded or offset (the settlement's debit line).</summary>
    Public Property RimborsoCompensazioneDebito As Decimal
    ''' <summary>Credit carried from the previous period, before what was refunded or offset.</summary>
    Public Property BaseCalcoloCreditoPeriodoPrecedente As Decimal
    ''' <summary>VP9 to VP13.</summary>
    Public Property CreditoAnnoPrecedente As Decimal
    Public Property VersamentiAutoUE As Decimal
    Public Property CreditiImposta As Decimal
    Public Property InteressiDovuti As Decimal
    Public Property MetodoAcconto As Integer?
    Public Property Acconto As Decimal

    ''' <summary>VP8: the previous period's credit less what of it was refunded or offset, never below zero.</summary>
    Public ReadOnly Property CreditoPeriodoPrecedente As Decimal
        Get
            Return Math.Max(BaseCalcoloCreditoPeriodoPrecedente - RimborsoCompensazioneDebito, 0D)
        End Get
    End Property

    ''' <summary>VP14: debits (VP6, VP7, VP12) less credits (VP6, VP8-VP11, VP13).</summary>
    Private ReadOnly Property Saldo As Decimal
        Get
            Return IvaDovuta + DebitoPrecedente + InteressiDovuti -
                   (IvaCredito + CreditoPeriodoPrecedente + CreditoAnnoPrecedente + VersamentiAutoUE + CreditiImposta + Acconto)
        End Get
    End Property

    Public ReadOnly Property ImportoDaVersare As Decimal
        Get
            Return Math.Max(Saldo, 0D)
        End Get
    End Property

    Public ReadOnly Property ImportoACredito As Decimal
        Get
            Return Math.Max(-Saldo, 0D)
        End Get
    End Property
End Class
