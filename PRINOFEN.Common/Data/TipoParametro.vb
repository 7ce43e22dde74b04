' Fifteen parameter types; brackets allow keyword names such as Date and Decimal as members.
Namespace Data
Public Enum TipoParametro

    [Char]

    Varchar

    Longvarchar

    Bit

    SmallInt

    Int

    Currency

    [Decimal]

    [Double]

    [Real]

    BigInt

    [Date]

    DateTime

    Time

    Blob

End Enum
End Namespace
