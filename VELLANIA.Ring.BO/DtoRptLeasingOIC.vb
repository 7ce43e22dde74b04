''' <summary>
''' Holds one leasing report row identified by contract number, asset description and year, followed
''' by independent decimal amounts: ValoreA1 to ValoreA9, ValoreD, ValoreG1 to ValoreG4, and ValoreM
''' through ValoreV, skipping ValoreS. The class has no logic, so no value is derived from another
''' here, and each stays zero unless the code filling the report sets it.
''' </summary>
Public Class DtoRptLeasingOIC

    Public Property NumeroContratto As String
    Public Property DescrizioneBene As String
    Public Property Anno As Integer

    Public Property ValoreA1 As Decimal
    Public Property ValoreA2 As Decimal
    Public Property ValoreA3 As Decimal
    Public Property ValoreA4 As Decimal
    Public Property ValoreA5 As Decimal
    Public Property ValoreA6 As Decimal
    Public Property ValoreA7 As Decimal
    Public Property ValoreA8 As Decimal
    Public Property ValoreA9 As Decimal
    Public Property ValoreD As Decimal

    Public Property ValoreG1 As Decimal
    Public Property ValoreG2 As Decimal
    Public Property ValoreG3 As Decimal
    Public Property ValoreG4 As Decimal
    Public Property ValoreM As Decimal
    Public Property ValoreN As Decimal
    Public Property ValoreO As Decimal
    Public Property ValoreP As Decimal
    Public Property ValoreQ As Decimal
    Public Property ValoreR As Decimal
    Public Property ValoreT As Decimal
    Public Property ValoreU As Decimal
    Public Property ValoreV As Decimal

End Class
