''' <summary>
''' Holds one declaration record tied to a business partner code. It carries the reception and
''' internal protocol data, a ceiling amount and a consumed amount. The remaining balance is derived
''' from those two amounts whenever it is read.
''' </summary>
Public Class DichiarazioneIntentoBP

#Region "Costructor"
    Sub New()
        Id = ""
        CodiceBp = String.Empty
        Numero = String.Empty
        ' Anno starts at -1 and Data at the Date default rather than real values, while the
        ' nullable Integer and Date properties stay Nothing until set.
        Anno = -1
        Data = Nothing
        AgenziaEntrate_NumeroProtocolloRicezioneParte1 = String.Empty
        ProtocolloInterno_Numero = String.Empty
        Annotazioni = String.Empty
    End Sub
#End Region

#Region "Properties"
    Public Property Id As String
    Public Property CodiceBp As String
    Public Property Numero As String
    Public Property Anno As Integer
    Public Property Data As Date

    Public Property AgenziaEntrate_NumeroProtocolloRicezioneParte1 As String
    Public Property AgenziaEntrate_NumeroProtocolloRicezioneParte2 As Integer?
    Public Property AgenziaEntrate_DataRicezione As Date?

    Public Property ProtocolloInterno_Numero As String
    Public Property ProtocolloInterno_Data As Date?

    Public Property Dati_ImportoFinoAConcorrenza As Decimal
    Public Property Annotazioni As String
    Public Property ImportoConsumato As Decimal
    Public Property ConsumoCalcolato As Boolean

    Public ReadOnly Property PlafondResiduo As Decimal
        Get
            ' Computed on each read and never stored: with a ceiling of 1000 and 250 consumed it
            ' returns 750, and it turns negative once consumption exceeds the ceiling.
            Return Dati_ImportoFinoAConcorrenza - ImportoConsumato
        End Get
    End Property
#End Region

End Class
