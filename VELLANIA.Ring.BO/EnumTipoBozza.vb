''' <summary>
''' The kind of a purchase-invoice draft, stored in U_BRABENEX_TIPOBOZZA: none, materialised ("M"),
''' dematerialised ("B"). FatturaAcquisto selects every purchase-invoice draft whatever its kind.
''' </summary>
Public Enum EnumTipoBozza
    None = 0
    Materializzazione = 1
    Smaterializzazione = 2
    FatturaAcquisto = 3
End Enum
