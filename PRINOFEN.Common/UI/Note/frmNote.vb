' Edits a set of notes grouped by category. The nav bar holds one link per category, and clicking
' a link or pressing F8 binds the grid to that category's note details, creating an empty note
' when the list has none for it. The note list passed in is changed in place and returned by Note,
' so callers read the result from it after the dialog closes. Template texts are inserted at the
' caret position last captured from the memo editor, and their translations are merged into the
' row when the grid commits it. Closing validates the current note and, depending on
' mostraSalvaEdEsci, either asks before discarding changes or saves without asking.
Imports DevExpress.XtraGrid
Imports DevExpress.XtraNavBar

Namespace UI.Note

Public Class frmNote(Of TOggetto As Structure, TCategoria As Structure)

  Inherits DevExpress.XtraEditors.XtraForm

  ''' <summary>
  ''' Overload that always shows the save-and-exit link.
  ''' </summary>
  Public Sub New(ByVal tipoOggetto As TOggetto, ByVal note As IList(Of Core.Note.Nota(Of TCategoria)), ByVal categorie As IList(Of CategoriaAutorizzazione), ByVal srvNota As Servizi.Note.ServiziNotaBase(Of TOggetto, TCategoria), _
                 ByVal srvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto), ByVal srvLingua As Servizi.ServiziLinguaBase)

    Me.New(tipoOggetto, note, categorie, srvNota, srvModelliNota, srvLingua, True)

  End Sub

  ''' <summary>
  ''' Only stores the dependencies; categories and notes are read in the Load handler, so both lists
  ''' must be filled before the form is shown.
  ''' </summary>
  Public Sub New(ByVal tipoOggetto As TOggetto, ByVal note As IList(Of Core.Note.Nota(Of TCategoria)), ByVal categorie As IList(Of CategoriaAutorizzazione), ByVal srvNota As Servizi.Note.ServiziNotaBase(Of TOggetto, TCategoria),
               ByVal srvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto), ByVal srvLingua As Servizi.ServiziLinguaBase, ByVal mostraSalvaEdEsci As Boolean)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    Me._Note = note
    Me._SrvNota = srvNota
    Me._SrvModelliNota = srvModelliNota
    Me._SrvLingua = srvLingua
    Me._Categorie = categorie
    Me._TipoOggetto = tipoOggetto
    Me._MostraSalvaEdEsci = mostraSalvaEdEsci
    Me.Icon = My.Resources.NoteIcon
  End Sub

  ''' <summary>
  ''' Shared with the caller: CaricaNoteCategoria appends a new Nota for each visited category that
  ''' had none, so the caller's list can grow.
  ''' </summary>
  Private _Note As IList(Of Core.Note.Nota(Of TCategoria))
  Private _SrvNota As Servizi.Note.ServiziNotaBase(Of TOggetto, TCategoria)
  Private _SrvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto)
  Private _SrvLingua As Servizi.ServiziLinguaBase
  Private _Categorie As IList(Of CategoriaAutorizzazione)
  Private _TipoOggetto As TOggetto
  ''' <summary>
  ''' When True the save-and-exit link is shown, F10 saves and closes, and closing asks before
  ''' discarding; when False, closing validates and keeps changes without asking.
  ''' </summary>
  Private _MostraSalvaEdEsci As Boolean

  ''' <summary>
  ''' Language codes that each chosen template is checked against; while empty, no translation
  ''' warning is shown.
  ''' </summary>
  Private _CodiciLinguaPerWanringModeliiSenzaTraduzioni As IList(Of String) = New List(Of String)

  ''' <summary>
  ''' Nothing keeps the previous list; blank codes are dropped, so {"IT", " ", "EN"} is stored as
  ''' {"IT", "EN"}.
  ''' </summary>
  Public Sub SetCodiciLinguaPerWarningModelliNotaNonTradotti(lingue As IList(Of String))

    If Not lingue Is Nothing Then
      Me._CodiciLinguaPerWanringModeliiSenzaTraduzioni = lingue.Where(Function(ll) Not String.IsNullOrWhiteSpace(ll)).ToList
    End If

  End Sub

  Public ReadOnly Property Note() As IList(Of Core.Note.Nota(Of TCategoria))
    Get
      Return Me._Note
    End Get
  End Property

  ''' <summary>
  ''' The note whose Dettagli are bound to the grid; Nothing until the first category is loaded,
  ''' which lets the first load skip validation.
  ''' </summary>
  Private NotaCorrente As Core.Note.Nota(Of TCategoria)
  Private CategoriaCorrente As CategoriaAutorizzazione

  ''' <summary>
  ''' Caret offset where the next template text is spliced in; Nothing makes the template replace
  ''' the whole cell value.
  ''' </summary>
  Private PosizioneCursore As Integer?

  Private SequenzaShortcut As String
  Private RecordingShortcut As Boolean
  ''' <summary>
  ''' Set by list and row changes, cleared by Salva or by the user agreeing to discard.
  ''' </summary>
  Private ModificheNonSalvate As Boolean

  ''' <summary>
  ''' Templates inserted since the last row commit; RowUpdated merges their translations into the
  ''' committed row and then empties the list, so each template applies to one commit only.
  ''' </summary>
  Private ModelliInseriti As New List(Of Core.CampoTraducibile)

  Private WithEvents ModelliNotaGridShortcutHandler As ModelliNotaXtraGridShortcutHandler(Of TOggetto)

  ''' <summary>
  ''' Window position and size are stored on every close, whatever the dialog result.
  ''' </summary>
  Private Sub frmNote_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    SaveFormSettings()

  End Sub

  ''' <summary>
  ''' Categories must be added to the nav bar before the first category is loaded, because loading
  ''' highlights its link by scanning the nav links.
  ''' </summary>
  Private Sub frmNote_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    LoadFormSettings()

    CaricaCategorie()
    CaricaNotePrimaCategoria()

    Me.riLinkTraduzioni.Image = My.Resources.language_skills_icon_14

    Me.nbiSalvaEsci.Visible = Me._MostraSalvaEdEsci

    Me.ModelliNotaGridShortcutHandler = New ModelliNotaXtraGridShortcutHandler(Of TOggetto)(Me.gvNote, Me.colTesto, Me._TipoOggetto, Me._SrvModelliNota)

  End Sub

  ''' <summary>
  ''' In save-and-exit mode the user may cancel the close to keep unsaved work; otherwise pending
  ''' edits are posted and, if anything changed, the close succeeds only when the current note
  ''' validates, returning OK.
  ''' </summary>
  Private Sub frmNote_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    If Me._MostraSalvaEdEsci Then
      If Not Me.ContinuaConModificheNonSalvate() Then
        e.Cancel = True
      Else
        My.Settings.Save()
      End If
    Else
      Me.BdsEndEdit()
      If ModificheNonSalvate Then
        If Salva() Then
          Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
          e.Cancel = True
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Each link's Tag holds its CategoriaAutorizzazione, which the mouse handler and
  ''' EvidenziaItemLinkCategoria read back.
  ''' </summary>
  Private Sub CaricaCategorie()

    For Each c In _Categorie
      Dim bl As NavBarItemLink = nbgCategorie.AddItem()
      bl.Item.Caption = c.Categoria.ToString()
      bl.Item.Tag = c
    Next

  End Sub

  Private Sub CaricaNotePrimaCategoria()

    If _Categorie.Any Then
      CaricaNoteCategoria(_Categorie.First)
    End If

  End Sub

  ''' <summary>
  ''' Hit-testing at mouse-up decides the target; clicks outside the categories group or not on a
  ''' link are ignored.
  ''' </summary>
  Private Sub NavBarControl1_MouseUp(sender As Object, e As MouseEventArgs) Handles NavBarControl1.MouseUp

    Dim ni = NavBarControl1.CalcHitInfo(e.Location)
    If ni.Group Is nbgCategorie Then
      If ni.InLink Then
        CaricaNoteCategoria(ni.Link.Item.Tag)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Leaving a category first posts edits and validates the current note; if that fails the grid
  ''' stays on the current category.
  ''' </summary>
  Private Sub CaricaNoteCategoria(ByVal categoria As CategoriaAutorizzazione)

    If NotaCorrente IsNot Nothing Then
      Me.BdsEndEdit()
      If Not ValidaNota(NotaCorrente) Then
        Exit Sub
      End If
    End If

    ' Categories are compared as boxed Integer values because TCategoria is only constrained to
    ' Structure; DirectCast to Integer succeeds only when TCategoria is Integer or an
    ' Integer-based enum, otherwise it throws InvalidCastException.
    NotaCorrente = _Note.FirstOrDefault(Function(n) DirectCast(CObj(n.Categoria), Integer) = DirectCast(CObj(categoria.Categoria), Integer))
    CategoriaCorrente = categoria

    ' A note is created on first visit, so every category the user opens ends up with an entry in
    ' _Note even if it stays empty.
    If NotaCorrente Is Nothing Then
      NotaCorrente = New Core.Note.Nota(Of TCategoria) With {.Categoria = categoria.Categoria}
      _Note.Add(NotaCorrente)
    End If

    bdsNoteDettagli.DataSource = NotaCorrente.Dettagli
    gvNote.ViewCaption = categoria.Categoria.ToString & IIf(categoria.SolaLettura, " (Sola lettura)", "")

    ' Read-only categories disable editing, deleting and adding in the grid.
    gvNote.OptionsBehavior.ReadOnly = categoria.SolaLettura
    gvNote.OptionsBehavior.AllowDeleteRows = IIf(categoria.SolaLettura, DevExpress.Utils.DefaultBoolean.[False], DevExpress.Utils.DefaultBoolean.[True])
    gvNote.OptionsBehavior.AllowAddRows = IIf(categoria.SolaLettura, DevExpress.Utils.DefaultBoolean.[False], DevExpress.Utils.DefaultBoolean.[True])

    ' Hiding the new-item row keeps read-only categories from showing an empty row to type into.
    If categoria.SolaLettura Then
      gvNote.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
    Else
      gvNote.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
    End If

    EvidenziaItemLinkCategoria(categoria.Categoria)

  End Sub

  ''' <summary>
  ''' Bolds the link of the loaded category and resets the others, matching by the same Integer
  ''' comparison as CaricaNoteCategoria.
  ''' </summary>
  Private Sub EvidenziaItemLinkCategoria(ByVal categoria As TCategoria)

    For Each il As NavBarItemLink In nbgCategorie.ItemLinks
      If DirectCast(CObj(CType(il.Item.Tag, CategoriaAutorizzazione).Categoria), Integer) = DirectCast(CObj(categoria), Integer) Then

        il.Item.Appearance.Font = New Drawing.Font(il.Item.Appearance.Font, FontStyle.Bold)
        ' Built from the font set just above, so hovering the current link shows bold plus
        ' underline.
        il.Item.AppearanceHotTracked.Font = New Drawing.Font(il.Item.Appearance.Font, FontStyle.Bold Or FontStyle.Underline)

      Else
        il.Item.Appearance.Font = New Drawing.Font(il.Item.Appearance.Font, FontStyle.Regular)
        il.Item.AppearanceHotTracked.Font = New Drawing.Font(il.Item.Appearance.Font, FontStyle.Underline)
      End If
    Next

  End Sub

  ''' <summary>
  ''' The service returns the inserted detail; its index in Dettagli is mapped to a grid row handle
  ''' so focus moves to it and the text editor opens.
  ''' </summary>
  Private Sub InserisciNota()

    If TypeOf Me.gvNote.GetFocusedRow Is Core.Note.NotaDettaglio Then
      Dim nd As Core.Note.NotaDettaglio = Me.gvNote.GetFocusedRow
      nd = Me._SrvNota.InserisciNota(NotaCorrente, nd)

      ' The service changed Dettagli directly, so the binding source and view must be refreshed to
      ' show it.
      bdsNoteDettagli.ResetBindings(False)
      Me.gvNote.RefreshData()
      Me.gvNote.FocusedRowHandle = gvNote.GetRowHandle(Me.NotaCorrente.Dettagli.IndexOf(nd))
      Me.gvNote.FocusedColumn = colTesto
      Me.gvNote.ShowEditor()

      Me.ModificheNonSalvate = True
    Else
      DevExpress.XtraEditors.XtraMessageBox.Show("Selezionare una nota", My.Application.Info.Description, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
    End If

  End Sub

  ''' <summary>
  ''' Group and new-item rows among the selection are skipped, so only real details are passed to
  ''' the service.
  ''' </summary>
  Private Sub UnisciNote()

    If Me.gvNote.SelectedRowsCount > 1 Then
      Dim note As New List(Of Core.Note.NotaDettaglio)

      For Each r As Integer In Me.gvNote.GetSelectedRows
        If Me.gvNote.IsDataRow(r) Then
          note.Add(Me.gvNote.GetRow(r))
        End If
      Next

      Me._SrvNota.UnisciNote(NotaCorrente, note)

      bdsNoteDettagli.ResetBindings(False)
      Me.gvNote.RefreshData()

      Me.ModificheNonSalvate = True
    Else
      DevExpress.XtraEditors.XtraMessageBox.Show("Selezionare almeno due note.", My.Application.Info.Description, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
    End If

  End Sub

  Private Function ValidaNota(ByVal nota As Core.Note.Nota(Of TCategoria)) As Boolean

    ' MessaggioValidazione is read only after Valida has returned False.
    If Me._SrvNota.Valida(nota) Then
      Return True
    Else
      MessageBox.Show(Me._SrvNota.MessaggioValidazione, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return False
    End If

  End Function

  ''' <summary>
  ''' Closes the editor, posts the row and ends the binding edit in that order, so validation and
  ''' the unsaved flag see text still being typed.
  ''' </summary>
  Private Sub BdsEndEdit()

    Me.gvNote.CloseEditor()
    Me.gvNote.UpdateCurrentRow()
    bdsNoteDettagli.EndEdit()

  End Sub

  ''' <summary>
  ''' A new row gets one past the highest Posizione: positions 1, 2, 5 give 6; an empty note starts
  ''' at 1.
  ''' </summary>
  Private Sub gvNote_InitNewRow(sender As Object, e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles gvNote.InitNewRow

    Dim nd As Core.Note.NotaDettaglio = Me.gvNote.GetRow(e.RowHandle)
    If NotaCorrente.Dettagli.Any() Then
      nd.Posizione = NotaCorrente.Dettagli.Max(Function(d) d.Posizione) + 1
    Else
      nd.Posizione = 1
    End If

  End Sub

  ''' <summary>
  ''' The caret is captured while the editor still exists, because after validation it closes and
  ''' template insertion would lose the position.
  ''' </summary>
  Private Sub gvNote_ValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles gvNote.ValidatingEditor

    If Me.gvNote.FocusedColumn Is colTesto Then
      SetLastCursorPosition()
    End If

  End Sub

  ''' <summary>
  ''' With a selection the end of it is used: SelectionStart 4 and SelectionLength 3 give 7; without
  ''' a memo editor the position is cleared.
  ''' </summary>
  Private Sub SetLastCursorPosition()

    Dim m As DevExpress.XtraEditors.MemoEdit = TryCast(Me.gvNote.ActiveEditor, DevExpress.XtraEditors.MemoEdit)
    If m IsNot Nothing Then
      If m.SelectionLength > 0 Then
        Me.PosizioneCursore = m.SelectionStart + m.SelectionLength
      Else
        Me.PosizioneCursore = m.SelectionStart
      End If
    Else
      Me.PosizioneCursore = Nothing
    End If

  End Sub

  Private Sub gvNote_RowUpdated(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectEventArgs) Handles gvNote.RowUpdated

    ' Commits in read-only categories neither mark changes nor merge template translations.
    If Not gvNote.OptionsBehavior.ReadOnly Then

      Me.ModificheNonSalvate = True

      Try

        Dim nd As Core.Note.NotaDettaglio = e.Row

        If Not nd Is Nothing Then
          For Each ct As Core.CampoTraducibile In Me.ModelliInseriti

            ' Key lists are copied first so the row's Traduzioni is not enumerated while it is
            ' being changed.
            Dim codiciLingua_ModelloDaCopiare, codiciLingua_NotaCorrente As New List(Of String)

            For Each tr As KeyValuePair(Of String, String) In nd.Testo.Traduzioni
              codiciLingua_NotaCorrente.Add(tr.Key)
            Next

            For Each tr As KeyValuePair(Of String, String) In ct.Traduzioni
              codiciLingua_ModelloDaCopiare.Add(tr.Key)
            Next

            ' Example: row {EN:"a"} and template {EN:"b", DE:"c"} give EN "a", newline, "b", and
            ' DE "c" is added.
            For Each cl As String In codiciLingua_NotaCorrente
              If ct.Traduzioni.ContainsKey(cl) Then
                nd.Testo.Traduzioni(cl) &= vbNewLine & ct.Traduzioni(cl)
              End If
            Next

            For Each cl As String In codiciLingua_ModelloDaCopiare
              If Not nd.Testo.Traduzioni.ContainsKey(cl) Then
                nd.Testo.Traduzioni.Add(cl, ct.Traduzioni(cl))
              End If
            Next

          Next
        End If

      Finally

        ' Cleared even if the merge throws, so templates are never merged into a later row.
        Me.ModelliInseriti.Clear()

      End Try

    End If

  End Sub

  Private Sub grdNote_EmbeddedNavigator_ButtonClick(sender As Object, e As DevExpress.XtraEditors.NavigatorButtonClickEventArgs) Handles grdNote.EmbeddedNavigator.ButtonClick

    ' Custom buttons act only on an editable, non read-only grid; the tag is compared
    ' case-insensitively.
    If gvNote.OptionsBehavior.Editable And Not gvNote.OptionsBehavior.ReadOnly AndAlso e.Button.ButtonType = DevExpress.XtraEditors.NavigatorButtonType.Custom Then

      Select Case True
        Case TypeOf e.Button.Tag Is String AndAlso CType(e.Button.Tag, String).ToUpper = "INSERISCI"
          InserisciNota()
        Case TypeOf e.Button.Tag Is String AndAlso CType(e.Button.Tag, String).ToUpper = "UNISCI"
          UnisciNote()
      End Select

    End If

  End Sub

  ''' <summary>
  ''' The first custom button is enabled only while at least one data row exists.
  ''' </summary>
  Private Sub gvNote_RowCountChanged(sender As Object, e As EventArgs) Handles gvNote.RowCountChanged

    If Me.gvNote.DataRowCount > 0 Then
      Me.grdNote.EmbeddedNavigator.Buttons.CustomButtons(0).Enabled = True
    Else
      Me.grdNote.EmbeddedNavigator.Buttons.CustomButtons(0).Enabled = False
    End If

  End Sub

  ''' <summary>
  ''' The second custom button follows UnisciNote's own rule of at least two selected rows.
  ''' </summary>
  Private Sub gvNote_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles gvNote.SelectionChanged

    If Me.gvNote.SelectedRowsCount > 1 Then
      Me.grdNote.EmbeddedNavigator.Buttons.CustomButtons(1).Enabled = True
    Else
      Me.grdNote.EmbeddedNavigator.Buttons.CustomButtons(1).Enabled = False
    End If

  End Sub

  Private Sub nbiSalvaEsci_LinkClicked(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles nbiSalvaEsci.LinkClicked

    SalvaeChiudi()

  End Sub

  Private Sub SalvaeChiudi()

    If Salva() Then

      Me.DialogResult = Windows.Forms.DialogResult.OK

    End If

  End Sub

  ''' <summary>
  ''' Validates only the note currently shown, since notes of other categories were validated when
  ''' the user left them; nothing is persisted here, the caller reads Note.
  ''' </summary>
  Private Function Salva() As Boolean

    Me.BdsEndEdit()

    If NotaCorrente IsNot Nothing AndAlso Not ValidaNota(NotaCorrente) Then
      Return False
    Else
      ModificheNonSalvate = False
      Return True
    End If

  End Function

  Private Sub nbiEsci_LinkClicked(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles nbiEsci.LinkClicked

    Me.Close()

  End Sub

  Private Sub frmNote_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

    ' F8 cycles categories, F10 saves and closes only in save-and-exit mode, and Escape closes
    ' only when no cell editor is open, so the first Escape ends the cell edit.
    Select Case e.KeyCode
      Case Windows.Forms.Keys.F8

        CaricaNoteCategoriaSuccessiva()

      Case Windows.Forms.Keys.F10

        If Me._MostraSalvaEdEsci Then
          SalvaeChiudi()

          e.Handled = True
        End If

      Case Windows.Forms.Keys.Escape

        If Me.gvNote.ActiveEditor Is Nothing Then
          Me.Close()
        End If

    End Select

  End Sub

  ''' <summary>
  ''' Wraps from the last category to the first; when CategoriaCorrente is Nothing, IndexOf gives -1
  ''' and index + 1 loads the first; with no categories both paths do nothing.
  ''' </summary>
  Private Sub CaricaNoteCategoriaSuccessiva()

    Dim index As Integer = _Categorie.IndexOf(CategoriaCorrente)
    If index = _Categorie.Count - 1 Then
      CaricaNotePrimaCategoria()
    Else
      CaricaNoteCategoria(_Categorie(index + 1))
    End If

  End Sub

  Private Sub nbiModelli_LinkClicked(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles nbiModelli.LinkClicked

    MostraModelliNota()

  End Sub

  ''' <summary>
  ''' The translation warning is shown before the text is inserted; the dialog is disposed after
  ''' use.
  ''' </summary>
  Private Sub MostraModelliNota()

    Dim frmModelli As New frmModelliNota(Of TOggetto)(Me._SrvModelliNota, Me._TipoOggetto, Me._SrvLingua, True)
    If frmModelli.ShowDialog = Windows.Forms.DialogResult.OK AndAlso Not frmModelli.NotaSelezionata Is Nothing Then
      MostraWarningPerModelloNontradotto(frmModelli.NotaSelezionata.Testo)
      InserisciTestoNota(frmModelli.NotaSelezionata.Testo)
    End If
    frmModelli.Dispose()

  End Sub

  Private Sub InserisciTestoNota(testo As Core.CampoTraducibile)

    ' Templates go only into the text column of a data row or the new-item row.
    If (Me.gvNote.IsDataRow(Me.gvNote.FocusedRowHandle) Or Me.gvNote.IsNewItemRow(Me.gvNote.FocusedRowHandle)) AndAlso Me.gvNote.FocusedColumn Is colTesto Then
      _InserisciTestoNota(testo)
    End If

  End Sub

  Private Sub _InserisciTestoNota(testo As Core.CampoTraducibile)

    ' Example: text "Hello world", caret 5, template " dear" gives "Hello dear world" with the
    ' caret at 10; Math.Min keeps the offset inside text that has since become shorter.
    If PosizioneCursore.HasValue AndAlso PosizioneCursore > -1 Then

      Me.gvNote.ShowEditor()
      If Me.gvNote.ActiveEditor IsNot Nothing Then

        With TryCast(Me.gvNote.ActiveEditor, DevExpress.XtraEditors.MemoEdit)
          Dim pos As Integer = Math.Min(PosizioneCursore.Value, .Text.Length)
          .Text = .Text.Substring(0, pos) & testo.ValoreStandard & .Text.Substring(pos)
          .SelectionStart = pos + testo.ValoreStandard.Length
        End With

      End If

    Else

      ' Without a captured caret the cell value is replaced by the template text.
      Me.gvNote.SetRowCellValue(Me.gvNote.FocusedRowHandle, Me.gvNote.FocusedColumn, testo.ValoreStandard)

    End If

    ' Recorded so RowUpdated can merge the template's translations when this row is committed.
    Me.ModelliInseriti.Add(testo)

  End Sub

  ''' <summary>
  ''' Setting the ByRef flag to True makes the handler skip its own insertion, so the text goes
  ''' through _InserisciTestoNota and is recorded in ModelliInseriti.
  ''' </summary>
  Private Sub ModelliNotaGridShortcutHandler_PrimaDiInserireTestoNota(testo As Core.CampoTraducibile, ByRef sovrascriviComportamentoPredefinito As Boolean) Handles ModelliNotaGridShortcutHandler.PrimaDiInserireTestoNota

    sovrascriviComportamentoPredefinito = True

    _InserisciTestoNota(testo)

  End Sub

  ''' <summary>
  ''' The caret is captured before insertion, and an empty row loses its old translations so they
  ''' are not merged with the template's.
  ''' </summary>
  Private Sub ModelliNotaGridShortcutHandler_ModelloNotaSelezionato(testo As Core.CampoTraducibile) Handles ModelliNotaGridShortcutHandler.ModelloNotaSelezionato

    SetLastCursorPosition()

    CancellaTraduzioniRigaCorrenteSeVuota(Me.gvNote.FocusedRowHandle)

    MostraWarningPerModelloNontradotto(testo)

  End Sub

  ''' <summary>
  ''' Language codes are compared case-insensitively, and each missing language shows its own
  ''' message box.
  ''' </summary>
  Private Sub MostraWarningPerModelloNontradotto(testo As Core.CampoTraducibile)

    If Me._CodiciLinguaPerWanringModeliiSenzaTraduzioni.Any Then
      For Each codLinguaRequisito As String In Me._CodiciLinguaPerWanringModeliiSenzaTraduzioni
        If Not testo.Traduzioni.Any(Function(tt) tt.Key.ToUpper = codLinguaRequisito.ToUpper) Then
          MessageBox.Show("Traduzione non inserita per la lingua " & codLinguaRequisito, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
      Next
    End If

  End Sub


  ''' <summary>
  ''' Added, deleted or changed items mark the form as changed; other change types such as Reset do
  ''' not.
  ''' </summary>
  Private Sub bdsNoteDettagli_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles bdsNoteDettagli.ListChanged
    Select Case e.ListChangedType
      Case ComponentModel.ListChangedType.ItemAdded, ComponentModel.ListChangedType.ItemDeleted, ComponentModel.ListChangedType.ItemChanged
        Me.ModificheNonSalvate = True
    End Select
  End Sub

  ''' <summary>
  ''' Answering Yes clears the flag, so a later check in the same close does not ask again.
  ''' </summary>
  Private Function ContinuaConModificheNonSalvate() As Boolean

    Me.BdsEndEdit()
    If Me.ModificheNonSalvate Then
      If MessageBox.Show("Esistono modifiche non salvate, se si continua le modifiche verranno perse." & vbNewLine _
                         & "Continuare senza salvare?", My.Application.Info.Description, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        Me.ModificheNonSalvate = False
        Return True
      Else
        Return False
      End If
    Else
      Return True
    End If

  End Function

  Private Const HELP_ONLINE As String = "http://www.help-docs.example/manuali/notyo/gestione_note.htm"

  ''' <summary>
  ''' Any error starting the browser is ignored; the cursor is restored in Finally either way.
  ''' </summary>
  Private Sub nbiHelp_LinkClicked(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles nbiHelp.LinkClicked

    Try

      Me.Cursor = Cursors.AppStarting
      System.Diagnostics.Process.Start(HELP_ONLINE)

    Catch ex As Exception

    Finally

      Me.Cursor = Cursors.Default

    End Try

  End Sub

  Private Sub LoadFormSettings()

    ' Reload drops in-memory setting values before position and size are applied.
    My.Settings.Reload()
    AppFX.UI.WinFormUtil.LoadFormSettings(Me, Me.WindowState, My.Settings.frmNoteLocation, My.Settings.frmNoteSize)

  End Sub

  Private Sub SaveFormSettings()

    AppFX.UI.WinFormUtil.SaveFormSettings(Me, Me.WindowState, My.Settings.frmNoteLocation, My.Settings.frmNoteSize)
    My.Settings.Save()

  End Sub

  ''' <summary>
  ''' Translations open only for a committed data row, and nothing happens without a language
  ''' service.
  ''' </summary>
  Private Sub riLinkTraduzioni_OpenLink(sender As Object, e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles riLinkTraduzioni.OpenLink
    If Me._SrvLingua IsNot Nothing Then
      If gvNote.IsDataRow(gvNote.FocusedRowHandle) Then

        Dim notaD As Core.Note.NotaDettaglio = gvNote.GetFocusedRow()
        Dim frmTrad As New frmTraduzioniCampo(notaD.Testo, Me._SrvLingua)
        frmTrad.ShowDialog()
        frmTrad.Dispose()

      Else
        DevExpress.XtraEditors.XtraMessageBox.Show("Necessario validare l'inserimento della riga prima di inserire le traduzioni", "Riga non validata", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Emptying the standard text also empties that row's translations.
  ''' </summary>
  Private Sub gvNote_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvNote.CellValueChanged
    If e.Column Is colTesto Then
      If (e.Value Is Nothing) OrElse String.IsNullOrWhiteSpace(e.Value) Then
        CancellaTraduzioniRigaCorrenteSeVuota(e.RowHandle)
      End If
    End If
  End Sub

  ''' <summary>
  ''' While the text column is being edited, emptiness is read from the memo editor because its text
  ''' may not be posted yet; otherwise the stored standard value is used. Errors are shown instead
  ''' of thrown.
  ''' </summary>
  Private Sub CancellaTraduzioniRigaCorrenteSeVuota(handler As Integer)
    Try
      If gvNote.IsDataRow(handler) Then
        Dim notaD As Core.Note.NotaDettaglio = gvNote.GetFocusedRow
        If notaD IsNot Nothing Then
          Dim isVuoto As Boolean
          If gvNote.FocusedColumn Is colTesto AndAlso gvNote.ActiveEditor IsNot Nothing Then
            If String.IsNullOrWhiteSpace(CType(gvNote.ActiveEditor, DevExpress.XtraEditors.MemoEdit).Text) Then
              isVuoto = True
            End If
          Else
            If String.IsNullOrWhiteSpace(notaD.Testo.ValoreStandard) Then
              isVuoto = True
            End If
          End If
          If isVuoto Then
            notaD.Testo.Traduzioni.Clear()
          End If
        End If
      End If
    Catch ex As Exception
      MessageBox.Show(ex.ToString, "Errore eliminazione note tradotte", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub riMemoEdit_Click(sender As Object, e As EventArgs) Handles riMemoEdit.Click
    SetLastCursorPosition()
  End Sub

  ''' <summary>
  ''' Pairs a category with whether its notes can be edited; read by the nav links and by
  ''' CaricaNoteCategoria.
  ''' </summary>
  Public Class CategoriaAutorizzazione

    Public Property Categoria() As TCategoria
    Public Property SolaLettura() As Boolean

  End Class

End Class
End Namespace
