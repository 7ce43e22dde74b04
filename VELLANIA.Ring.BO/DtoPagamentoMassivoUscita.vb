' Holds the data of one document instalment for a mass payment, from document and instalment
' amounts to payment method, block status, batch, branch, withholding tax and distribution rule
' codes. The two methods work only on values already stored in the properties. CalcolaResiduoRata
' reads ImportoRitenutaAccontoRata rather than calling CalcolaImportoRitenutaAccontoRata, so the
' instalment's withholding share must be stored first for the residual to account for it.
Imports SAPbobsCOM

Public Class DtoPagamentoMassivoUscita

    ''' <summary>
    ''' Only these three strings start empty; the other String properties stay Nothing until
    ''' assigned.
    ''' </summary>
    Public Sub New()
        CardCode = ""
        CardName = ""
        NumeroRiferimento = ""
    End Sub

    Public Property CardCode As String
    Public Property CardName As String
    Public Property DocEntry As Integer
    Public Property NumDoc As Integer
    Public Property NumeroRiferimento As String

    Public Property DataReg As Date
    Public Property DataDoc As Date
    Public Property TotDoc As Decimal
    Public Property ResiduoDoc As Decimal

    Public Property NumRata As Integer
    Public Property NumRate As Integer
    Public Property ImportoRata As Decimal
    Public Property ScadenzaRata As Date
    Public Property ImportoPagatoRata As Decimal
    Public Property ResiduoRata As Decimal
    Public Property ImportoPagamento As Decimal
    ''' <summary>
    ''' Builds a readable instalment label, e.g. NumRata 2 and NumRate 3 give "2 di 3".
    ''' </summary>
    Public ReadOnly Property RataStringa As String
        Get
            Return NumRata.ToString() & " di " & NumRate.ToString()
        End Get
    End Property

    Public Property MetodoPagamento As String
    Public Property PagamentoBloccato As Boolean
    Public Property MotivoBloccoPagamento As String

    Public Property Divisa As String

    Public Property IdDistinta As String
    Public Property ImportoDistinta As Decimal
    Public Property IdRataDistinta As String

    Public Property IdFiliale As Nullable(Of Integer)

    Public Property PercentualeRata As Decimal
    Public Property ImportoTotaleRitenutaAcconto As Decimal
    Public Property ImportoRitenutaAccontoRata As Decimal
    Public Property ImportoPagatoRitenutaAccontoRata As Decimal
    Public Property CategoriaRitenutaAccontoPagamento As Boolean

    Public Property CodiceProgetto As String
    Public Property CodiceRegolaDistribuzione1 As String
    Public Property CodiceRegolaDistribuzione2 As String
    Public Property CodiceRegolaDistribuzione3 As String
    Public Property CodiceRegolaDistribuzione4 As String
    Public Property CodiceRegolaDistribuzione5 As String

    Public Property IdDto As String
    Public Property TipoOggetto As BoObjectTypes
    Public Property Osservazioni As String
    Public Property IbanBpPresente As Boolean
    Public Property CIG As String
    Public Property CUP As String

    'metodo che prende la percentuale della rata e ne calcola l'importo rispetto al totale della ritenuta d'acconto del documento
    Public Function CalcolaImportoRitenutaAccontoRata(numeroDecimaliImporti As Integer) As Decimal
        ' PercentualeRata is on a 0 to 100 scale; e.g. total withholding 100, percentage 33.335,
        ' two decimals gives 33.335 rounded away from zero to 33.34.
        Return Math.Round(ImportoTotaleRitenutaAcconto * (PercentualeRata / 100), numeroDecimaliImporti, MidpointRounding.AwayFromZero)
    End Function

    'metodo che calcola il residuo della rata
    'nel residuo della ritenuta si sottrae all'importo delle ritenute anche l'importo di rata pagato nella specifica rata corrente del documento
    Public Function CalcolaResiduoRata() As Decimal
        ' E.g. instalment 1000 with 200 paid, withholding 40 with 10 paid gives 800 minus 30, so
        ' 770.
        Return (Me.ImportoRata - Me.ImportoPagatoRata) - _
           (Me.ImportoRitenutaAccontoRata - Me.ImportoPagatoRitenutaAccontoRata)
    End Function

End Class
