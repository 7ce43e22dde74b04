' Public enum of two rotation directions; Orario is zero and the default.
Namespace Enums
Public Enum EnSensoRotazione

    Orario

    Antiorario
End Enum
End Namespace
