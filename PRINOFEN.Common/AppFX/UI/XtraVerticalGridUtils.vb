' Filters vertical grid rows by caption: the row operation shows a row when its caption contains
' the search text, ignoring case, and shows every row when the text is blank.
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraVerticalGrid

Namespace AppFX.UI
Public Class XtraVerticalGridUtils

  Public Class FindRowByCaptionOperaton
    Inherits RowOperation

    Private _Text As String

    Public Sub New(ByVal text As String)
      _Text = text
    End Sub

    Public Overrides Sub Execute(ByVal row As BaseRow)
      row.Visible = String.IsNullOrWhiteSpace(_Text) OrElse row.Properties.Caption.ToLower().Contains(_Text.ToLower())
    End Sub

    Public Overrides Function NeedsVisitChildren(ByVal row As BaseRow) As Boolean
      Return False
    End Function
  End Class


End Class
End Namespace
