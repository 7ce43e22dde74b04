''' <summary>
''' The date a VAT print or settlement selects its postings by: the posting date (stored as "P") or the
''' VAT allocation date (stored as "V"). The callers name each of the two dates in several ways; every
''' other member is an alias of one of them.
''' </summary>
Public Enum EnumTipoDataIVA
    ' The posting date is the default: a caller that passes Nothing (the VAT communication's taxable amounts) means it.
    Sconosciuto = -1
    DataRegistrazione = 0
    DataAllocazioneIVA = 1

    Registrazione = DataRegistrazione
    PerFattura = DataRegistrazione
    DataFattura = DataRegistrazione
    DataCompetenzaIVA = DataRegistrazione

    DataAllocazione = DataAllocazioneIVA
    Allocazione = DataAllocazioneIVA
    AllocazioneIVA = DataAllocazioneIVA
    DATA_ALLOCAZIONE_IVA = DataAllocazioneIVA
    DataIVA = DataAllocazioneIVA
    DataRegistrazionePIVA = DataAllocazioneIVA
    OrdineDiVendita = DataAllocazioneIVA
End Enum
