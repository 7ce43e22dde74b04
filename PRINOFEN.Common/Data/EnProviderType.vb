' Public enum of three provider choices; None is zero, so it is the default.
Namespace Data
Public Enum EnProviderType

    None

    Odbc

    Native
End Enum
End Namespace
