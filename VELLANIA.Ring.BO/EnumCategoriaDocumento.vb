''' <summary>
''' The side of a row of the VAT summary, whose Category column holds "1" or "2"; the values match
''' DtoLiquidazioneIva.EnumCategoriaIva.
''' </summary>
Public Enum EnumCategoriaDocumento
    None = 0
    Acquisti = 1
    Vendite = 2
End Enum
