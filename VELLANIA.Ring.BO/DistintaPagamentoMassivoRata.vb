''' <summary>
''' Plain record that ties a batch (IdDistinta) to one document instalment and the amount to pay.
''' </summary>
Public Class DistintaPagamentoMassivoRata

    Public Property Id As String = ""
    Public Property IdDistinta As String = ""
    Public Property ObjType As String = ""
    Public Property DocEntry As Integer
    Public Property InstallmentId As Integer
    Public Property ImportoDaPagare As Double

End Class
