''' <summary>
''' A VAT code that may not be used in documents of one series.
''' </summary>
Public Class BloccoIvaPerSerie
    Public Property IdSerie As Integer
    Public Property CodiceIva As String = ""
End Class
