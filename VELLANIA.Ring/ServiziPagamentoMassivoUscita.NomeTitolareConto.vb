' Adds one string property to the nested private DtoFileSEPA structure through partial
' declarations.
Imports System.Transactions
Imports VELLANIA.Ring.BO
Partial Public Class ServiziPagamentoMassivoUscita
    Partial Public Class FileSEPA
        Partial Private Structure DtoFileSEPA
            ''' <summary>
            ''' Has no validation and stays Nothing until assigned.
            ''' </summary>
            Public Property NomeTitolareConto As String
        End Structure
    End Class
End Class
