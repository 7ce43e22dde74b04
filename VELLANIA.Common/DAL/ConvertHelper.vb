' Maps a Y/N flag to Boolean; only "Y" gives True.
Namespace DAL
Public Class ConvertHelper
    Public Shared Function StringToBool(value As String) As Boolean
        Return (value = "Y")
    End Function
End Class
End Namespace
