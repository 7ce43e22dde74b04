''' <summary>
''' Summary row with two integer numbers, a registration date, a Decimal total and remarks, which
''' start empty rather than Nothing.
''' </summary>
Public Class DtoPrimaNota
#Region "Costructor"
    Sub New()
        Osservazioni = ""
    End Sub
#End Region
#Region "Public propeterties"
    Public Property NumeroTransazione As Integer
    Public Property Numero As Integer
    Public Property DataRegistrazione As Date
    Public Property Totale As Decimal
    Public Property Osservazioni As String
#End Region


End Class
