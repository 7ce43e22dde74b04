' Holds add-on install data as plain properties, with no behaviour or validation.
Namespace BO
Public Class AddonInstallInfo

    Public Property Nome As String = ""
    Public Property VersioneDb As Integer
    Public Property Installazione As String = ""
    Public Property ChiaveLicenza As String = ""
    Public Property NumeroUtenti As Integer

    ''' <summary>
    ''' Unlike the other string properties, this one starts as Nothing rather than an empty string.
    ''' </summary>
    Public Property ChiaveLicenzaAPI As String

End Class
End Namespace
