''' <summary>
''' The kind of a VAT period and the company's settlement mode: monthly, quarterly or the whole year.
''' The callers name each kind in several ways; every other member is an alias of one of them.
''' </summary>
Public Enum EnumModalitaIVA
    None = 0
    Mensile = 1
    Trimestrale = 2
    Annuale = 3

    Nessuna = None
    INC = Mensile
    Allocazione = Mensile
    IVA = Trimestrale
    Quadrimestrale = Trimestrale
    Liquidazione = Trimestrale
    IVASottorientata = Annuale
    FE = Annuale
    TrimestraleLiquidatoPrecedente = Annuale
    ' Added to the configured mode where every period of it is meant: it matches no period itself.
    Entrambe = None
End Enum
