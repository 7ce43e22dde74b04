Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports System.Windows.Forms

Namespace AppFX.UI
Public Class XtraGridUtils

  ''' <summary>
  ''' Incolla in formato Excel (righe divise da '\r\n' e colonne separate da '\t') all'interno della GridView del testo copiato negli appunti 
  ''' </summary>
  ''' <param name="view">Vista dove sono da incollare i dati</param>
  <Obsolete("Valutare l'utilizzo del metodo nativo 'PasteFromClipboard' della GridView")>
  Public Shared Sub PasteFromExcelFormattedClipboard(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
    Dim csvRows As String = GetClipboardData()
    ' Splits on LF only; the CR left at the end of each row is removed below, so both CRLF and LF
    ' text paste the same way.
    Dim rows As String() = csvRows.Split(ControlChars.Lf)

    ' The paste starts at the focused cell, so it needs an editable view and a focused row.
    If rows.Length < 1 OrElse (view.OptionsBehavior.ReadOnly = True Or view.OptionsBehavior.Editable = False) OrElse view.GetFocusedRow() Is Nothing Then Return

    Dim currentRowHandle As Integer = view.FocusedRowHandle
    Dim currentColumn As GridColumn = view.FocusedColumn
    For Each CurrRow As String In rows
      ' A blank line writes nothing but still uses up a grid row, because the row handle is
      ' advanced below anyway.
      If Not String.IsNullOrWhiteSpace(CurrRow) Then
        Dim cols As String() = CurrRow.Replace(ControlChars.Cr, "").Split(ControlChars.Tab)

        Dim nextColumn As GridColumn = currentColumn
        For i As Integer = 0 To cols.Length - 1
          ' Read-only or non-editable columns are skipped but still use up a clipboard cell, so
          ' the following cells stay lined up with the visible columns.
          If Not nextColumn.ReadOnly And nextColumn.OptionsColumn.AllowEdit Then
            view.SetRowCellValue(currentRowHandle, nextColumn, cols(i))
          End If
          ' Moves by visible index, so hidden columns are jumped over; cells beyond the last
          ' visible column are dropped.
          nextColumn = view.GetVisibleColumn(nextColumn.VisibleIndex + 1)
          If nextColumn Is Nothing Then Exit For
        Next i
      End If
      currentRowHandle += 1
      ' Pasting never adds rows. Example: RowCount 5 and focus on handle 3 fills handles 3 and 4,
      ' then stops.
      If currentRowHandle + 1 > view.RowCount Then Exit For
    Next CurrRow
  End Sub

  ''' <summary>
  ''' Returns "" when there is no text, so the paste writes nothing. System.Windows.Clipboard must
  ''' be called from an STA thread.
  ''' </summary>
  Private Shared Function GetClipboardData() As String
    Dim o As System.Windows.Forms.IDataObject
    o = System.Windows.Forms.Clipboard.GetDataObject()
    If o Is Nothing Then Return ""
    If o.GetDataPresent(Windows.Forms.DataFormats.Text) Then
      Return CStr(o.GetData(Windows.Forms.DataFormats.Text))
    Else
      Return ""
    End If
  End Function

  Public Shared Function GetCurrentSkinElement(ByVal elementName As String) As SkinElement
    Dim tmpSkin As DevExpress.Skins.Skin = DevExpress.Skins.GridSkins.GetSkin(DevExpress.LookAndFeel.UserLookAndFeel.Default.ActiveLookAndFeel)
    Dim element As SkinElement = tmpSkin(elementName)
    Return element
  End Function

  ''' <summary>
  ''' Data una Griglia, controlla se il puntatore del mouse è posizionato su un dataRow (non mi interessa però se sulla riga ci sia anche la colonna, mi basta la riga).
  ''' </summary>
  ''' <param name="mousePosition">Coordinate del mouse rispetto al desktop</param>
  ''' <param name="view">GridView su cui voglio fare il test</param>
  Public Shared Function MouseIsOnDataRow(ByVal mousePosition As Point, view As GridView) As Boolean
    Return MouseIsOnDataRow(mousePosition, view, Nothing)
  End Function

  ''' <summary>
  ''' Data una Griglia, controlla se il puntatore del mouse è posizionato su un dataRow (non mi interessa però se sulla riga ci sia anche la colonna, mi basta la riga).
  ''' </summary>
  ''' <param name="mousePosition">Coordinate del mouse rispetto al desktop</param>
  ''' <param name="view">GridView su cui voglio fare il test</param>
  ''' <param name="rowHandle">Valore di ritorno, handle della riga</param>
  Public Shared Function MouseIsOnDataRow(ByVal mousePosition As Point, view As GridView, ByRef rowHandle As Integer) As Boolean

    ' mousePosition is in screen coordinates, so it is converted to grid client coordinates before
    ' the hit test.
    Dim pointIntoGrid As Point = view.GridControl.PointToClient(mousePosition)
    Dim gridHitInfo As GridHitInfo = view.CalcHitInfo(pointIntoGrid)

    ' Group rows and other non-data rows return False with rowHandle set to -1.
    If gridHitInfo.InRow AndAlso view.IsDataRow(gridHitInfo.RowHandle) Then
      rowHandle = gridHitInfo.RowHandle
      Return True
    Else
      rowHandle = -1
      Return False
    End If

  End Function

  ''' <summary>
  ''' Setta in ReadOnly e in Editable correttamente tutte le gridView associate alla grid.
  ''' </summary>
  Public Shared Sub SetReadOnly(ByVal grid As GridControl, ByVal flagReadOnly As Boolean)
    ' Covers every view of the grid, detail views included, not only MainView; Editable is always
    ' set to the inverse of ReadOnly.
    For Each view As BaseView In grid.Views
      If TypeOf view Is ColumnView Then
        With CType(view, ColumnView).OptionsBehavior
          .ReadOnly = flagReadOnly
          .Editable = Not flagReadOnly
          If flagReadOnly = True Then
            .AllowAddRows = DefaultBoolean.False
          Else
            .AllowAddRows = DefaultBoolean.True
          End If
          If flagReadOnly = True Then
            .AllowDeleteRows = DefaultBoolean.False
          Else
            .AllowDeleteRows = DefaultBoolean.True
          End If
        End With
      End If
      ' The new-item row is hidden only when switching to read-only; switching back does not
      ' restore its position.
      If flagReadOnly = True Then
        If TypeOf view Is GridView Then
          CType(view, GridView).OptionsView.NewItemRowPosition = NewItemRowPosition.None
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Does nothing unless an editor is open and that editor is a TextEdit.
  ''' </summary>
  Public Shared Sub SetNumericMaskToActiveTextEditEditor(view As GridView, editMask As String)
    If view.ActiveEditor IsNot Nothing Then
      Dim textBox As TextEdit = TryCast(view.ActiveEditor, TextEdit)
      If textBox IsNot Nothing Then XtraEditorsUtils.SetNumericMaskToTextEdit(textBox, editMask)
    End If
  End Sub

  ''' <summary>
  ''' Abilita/disabilita dei Bottoni custom (in base alla proprietà Tag) del Navigator Embedded di una griglia
  ''' </summary>
  Public Shared Sub EnableNavigatorCustomButtons(grid As GridControl, enable As Boolean, buttonsTags As String())

    For Each button As NavigatorCustomButton In grid.EmbeddedNavigator.Buttons.CustomButtons
      ' Tags are compared as strings; buttons whose tag is not listed keep their current state.
      If buttonsTags.Contains(CStr(button.Tag)) Then
        button.Enabled = enable
      End If
    Next
  End Sub
End Class
End Namespace
