''' <summary>
''' A choose-from-list form type whose rows are filtered by partner, and the column that holds the
''' partner code.
''' </summary>
Public Class CflFormType
    Public Property FormType As String = ""
    Public Property CardCodeColId As String = ""
End Class
