' Lets the user delete unbound columns from the grid view passed to the constructor. On load it
' lists the caption of each column whose unbound type is not Bound. If there are none, it shows a
' notice and closes. After the user confirms, each checked caption is matched back to a column,
' which is then removed from the view.
Imports DevExpress.XtraGrid.Views.Grid

Namespace UI.Csv
Friend Class frmEliminaUnbound

    Private _vista As GridView

    Public Sub New(ByVal vista As GridView)
        MyBase.New()
        InitializeComponent()
        _vista = vista
    End Sub

    Private Sub frmEliminaUnbound_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PopolaLista()
        ControllaListaVuota()
    End Sub

    Private Sub ControllaListaVuota()
        If Me.clbColonneUnbound.Items.Count = 0 Then
            MessageBox.Show("Nessuna colonna utente trovata", "Nessuna colonna trovata", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        End If
    End Sub

    Private Sub PopolaLista()
        Me.Cursor = Cursors.WaitCursor
        For Each colonna As DevExpress.XtraGrid.Columns.GridColumn In _vista.Columns
            ' Columns are listed only by caption, so the delete step has to find them again by
            ' comparing captions.
            If colonna.UnboundType <> DevExpress.Data.UnboundColumnType.Bound Then
                Me.clbColonneUnbound.Items.Add(colonna.Caption)
            End If
        Next
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' Only a No answer cancels; the form stays open in that case.
        If MessageBox.Show("Si è sicuri di voler eliminare le colonne selezionate?", "Conferma eliminazione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then
            ' Copy of the non-bound columns, so removing from _vista.Columns does not disturb this
            ' lookup.
            Dim listaColonneNoUnbound As New List(Of DevExpress.XtraGrid.Columns.GridColumn)
            For Each colonna As DevExpress.XtraGrid.Columns.GridColumn In _vista.Columns
                If colonna.UnboundType <> DevExpress.Data.UnboundColumnType.Bound Then listaColonneNoUnbound.Add(colonna)
            Next
            Dim str As String = ""
            For Each itemChecked In Me.clbColonneUnbound.CheckedItems
                str = itemChecked.ToString
                ' When two unbound columns share a caption, only the first match is removed for
                ' each checked item. It is also removed from the local list, so a second checked
                ' item with the same caption reaches the next column.
                Dim arrCols = From L In listaColonneNoUnbound Where L.Caption = str
                If arrCols.Count > 0 Then
                    _vista.Columns.Remove(arrCols(0))
                    listaColonneNoUnbound.Remove(arrCols(0))
                End If
            Next
            Me.Close()
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub

End Class
End Namespace
