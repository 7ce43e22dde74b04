''' <summary>
''' Holds one batch of instalments to pay or collect, with lock and closed flags, a payment
''' direction, an internal bank account code and an optional requested execution date. The partner
''' side is not stored: it is recomputed from Rate on each read, so it follows any change to that
''' list.
''' </summary>
Public Class DistintaPagamentoMassivo

#Region "Property"

    Public Property Id As String = ""
    Public Property Bloccata As Boolean
    Public Property Chiusa As Boolean
    Public Property TipoPagamento As EnTipoPagamento = EnTipoPagamento.None
    Public Property DataCreazione As DateTime
    Public Property CodiceContoCoGeBancaInterna As String = ""
    Public Property DataRichiestaEsecuzionePagamento As DateTime?
    Public Property Rate As IList(Of DistintaPagamentoMassivoRata) = New List(Of DistintaPagamentoMassivoRata)
    ''' <summary>
    ''' Returns None for an empty Rate list, Fornitore if any instalment has ObjType 18 or 19, and
    ''' Cliente otherwise; for example, types 13 and 18 together give Fornitore.
    ''' </summary>
    Public ReadOnly Property TipoBusinessPartner As EnTipoBusinessPartner
        Get
            If Rate.Any Then
                ' CInt throws on a non-numeric ObjType, and Any stops at the first match, so only
                ' the instalments checked before a match are converted.
                If Rate.Any(Function(r) CInt(r.ObjType) = 18 OrElse CInt(r.ObjType) = 19) Then
                    Return EnTipoBusinessPartner.Fornitore
                Else
                    Return EnTipoBusinessPartner.Cliente
                End If
            Else
                Return EnTipoBusinessPartner.None
            End If
        End Get
    End Property

#End Region

#Region "Enumeratori"

    Public Enum EnTipoBusinessPartner
        None
        Fornitore
        Cliente
    End Enum

    ''' <summary>
    ''' The alias names share values with Uscita and Entrata, so the stored value alone can't tell
    ''' which name was set.
    ''' </summary>
    Public Enum EnTipoPagamento
        None
        Uscita
        Entrata

        ' Named after the stored codes: "U" outgoing, "E" incoming.
        Sconosciuto = None
        Immediato = Uscita
        PagamentoMassivoUscita = Uscita
        Posticipato = Entrata
    End Enum

#End Region

End Class
