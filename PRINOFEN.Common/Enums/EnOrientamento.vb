' Public enum of three orientation options; Originale is zero and the default.
Namespace Enums
Public Enum EnOrientamento

    Originale

    Verticale

    Orizzontale
End Enum
End Namespace
