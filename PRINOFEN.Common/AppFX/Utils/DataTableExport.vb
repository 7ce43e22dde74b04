' Binds a DataTable to a grid that is built in code and never shown, so the table can be written
' to HTML or XLSX with the grid's print styling. AddHyperLinkColumn names the link columns. Each
' export method then sets number formats and link handling on the shared view before exporting.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraGrid

Namespace AppFX.Utils
Public Class DataTableExport
  Private _DataTable As DataTable
  Private Grd As GridControl
  Private Gv As Views.Grid.GridView
  ''' <summary>
  ''' Holds field names that are matched case-sensitively against GridColumn.FieldName. They are
  ''' read only when an export runs, so names must be added before that.
  ''' </summary>
  Private HyperLinkColumns As List(Of String) = New List(Of String)

  Public Sub New(dataTable As DataTable)
    _DataTable = dataTable
    SetGrid()
  End Sub

  Private Sub SetGrid()
    Grd = New GridControl
    Gv = New Views.Grid.GridView

    Grd.MainView = Gv
    Grd.ViewCollection.AddRange(New Views.Base.BaseView() {Gv})
    Gv.GridControl = Grd

    Gv.OptionsView.ColumnAutoWidth = False
    Gv.OptionsPrint.AutoWidth = False
    Gv.OptionsPrint.EnableAppearanceEvenRow = True
    Gv.OptionsPrint.EnableAppearanceOddRow = True
    Gv.OptionsPrint.UsePrintStyles = True
    Gv.AppearancePrint.EvenRow.BackColor = Color.LightYellow
    Gv.AppearancePrint.OddRow.BackColor = Color.AliceBlue

    ' The grid is never placed on a form, so it gets its own BindingContext for the DataSource
    ' binding to work.
    Grd.BindingContext = New System.Windows.Forms.BindingContext()
    Grd.DataSource = _DataTable
    Gv.BestFitColumns()
  End Sub

  ''' <summary>
  ''' Formats stay on the view, so each export overwrites what the previous one set. Integer columns
  ''' always show thousands separators and no decimals.
  ''' </summary>
  Private Sub SetColumnFormat(formatStringDecimals As String)
    For Each column As DevExpress.XtraGrid.Columns.GridColumn In Gv.Columns
      Select Case True
        Case column.ColumnType Is GetType(Int16), column.ColumnType Is GetType(Int32), column.ColumnType Is GetType(Int64)
          column.DisplayFormat.FormatType = FormatType.Numeric
          column.DisplayFormat.FormatString = "n0"
        Case column.ColumnType Is GetType(Decimal), column.ColumnType Is GetType(Double), column.ColumnType Is GetType(Single)
          If formatStringDecimals = "" Then
            column.DisplayFormat.FormatType = FormatType.None
            column.DisplayFormat.FormatString = ""
          Else
            column.DisplayFormat.FormatType = FormatType.Numeric
            column.DisplayFormat.FormatString = formatStringDecimals
          End If
      End Select
    Next
  End Sub

  Public Sub AddHyperLinkColumn(columnName As String)
    HyperLinkColumns.Add(columnName)
  End Sub

  Private Sub SetHyperLinks()
    If HyperLinkColumns.Any Then
      Dim HyperLink As New RepositoryItemHyperLinkEdit()
      For Each column As DevExpress.XtraGrid.Columns.GridColumn In Gv.Columns
        If HyperLinkColumns.Contains(column.FieldName) Then
          column.ColumnEdit = HyperLink
        End If
      Next
    End If
  End Sub

  Private Sub TransformLinksForHtmlExport()
    If HyperLinkColumns.Any Then
      Dim HyperLink As New RepositoryItemHyperLinkEdit()
      For Each column As DevExpress.XtraGrid.Columns.GridColumn In Gv.Columns
        If HyperLinkColumns.Contains(column.FieldName) Then
          For Each row As DataRow In _DataTable.Rows
            row.BeginEdit()
            row.Item(column.FieldName) = String.Format("file:///{0}{1}", row(column.FieldName), " ")
            row.EndEdit()
          Next
        End If
      Next
    End If
  End Sub

  Public Sub ExportToHtml(fileName As String)
    SetColumnFormat("#,##0.#######")
    ' The link prefixes are written to a copy so the caller's table keeps its values.
    Dim SourceTable As DataTable = _DataTable
    _DataTable = SourceTable.Copy()
    Try
      Grd.DataSource = _DataTable
      TransformLinksForHtmlExport()
      ' The widths are fitted again because the prefixed values are wider than the originals.
      Gv.BestFitColumns()
      Gv.ExportToHtml(fileName)
    Finally
      _DataTable = SourceTable
      Grd.DataSource = _DataTable
    End Try
  End Sub

  Public Sub ExportToXlsx(fileName As String)
    ' The standard "n" format gives two decimals, so 1234.5 shows as 1,234.50 under an en-US
    ' culture, while the HTML export keeps up to seven decimals.
    SetColumnFormat("n")
    SetHyperLinks()
    Gv.ExportToXlsx(fileName)
  End Sub
End Class
End Namespace
