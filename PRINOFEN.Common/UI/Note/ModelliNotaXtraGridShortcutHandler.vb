Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Namespace UI.Note

    ''' <summary>
    ''' Classe che implementa l'inserimento dei modelli nota in un <see cref="PRINOFEN.Common.Core.Note.ModelloNota">modello nota</see> 
    ''' in una griglia DevExpress. In particolare, funziona "in asbsoluto" per TUTTI
    ''' i Modello nota che hanno dei "tasti di scelta rapida" (su questo argomento 
    ''' è possibile informarsi meglio al link <a href="https://support.office.com/it-it/article/fare-in-modo-che-il-testo-automatico-venga-visualizzato-mentre-si-scrive-72d82f6b-6f69-4ae9-a815-113206f8441a">Help Online</a>)
    ''' Implementa i comportamenti di default per lavorare con i modelli, ma è possibile gestire comportamenti personalizzati
    ''' effettuando l'override del metodo. 
    ''' Puà essere utilizzata con qualsiasi controllo discendente dalla <see cref="DevExpress.XtraGrid.Views.Base.ColumnView">ColumnView</see> di DevExpress 
    ''' </summary>
    Public Class ModelliNotaXtraGridShortcutHandler(Of TOggetto As Structure)

        ''' <summary>
        ''' Datasource della griglioa
        ''' </summary>
        Private WithEvents _GridView As ColumnView

        ''' <summary>
        ''' Colonna della griglia contenente l'nota su cui si vuole applicare l'inserimento del testo nota.
        ''' </summary>
        Private _NotaGridColumn As GridColumn

        ''' <summary>
        ''' Tipo Entità
        ''' </summary>
        Private _TipoOggetto As TOggetto

        ''' <summary>
        ''' Service per la lettura dei modelli nota.
        ''' </summary>
        Private _SrvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto)

        ''' <summary>
        ''' Evento lanciato quando viene mostrato un editor sulla cella della nota.
        ''' E' necessario gestire questo evento e, all'interno, gestire la comparsa sul proprio editor
        ''' le quattro funzioni per gestire il shortcut di inserimento
        ''' </summary>
        Public Event GridViewShownEditor()

        ''' <summary>
        ''' Evento scatenato quando viene intercettato un modello nota 
        ''' </summary>
        Public Event ModelloNotaSelezionato(testo As Core.CampoTraducibile)

        ''' <summary>
        ''' Evento lanciato prima di inserire la nota nella cella, ed offre la possibilità di effettuare autonomamente 
        ''' l'inserimento della nota, sostituendosi al comportamento presistente:
        ''' </summary>
        ''' <param name="sovrascriviComportamentoPredefinito">True per sovrascrivere il comportamento predefinito.  </param>
        Public Event PrimaDiInserireTestoNota(testo As Core.CampoTraducibile, ByRef sovrascriviComportamentoPredefinito As Boolean)
        ''' <summary>
        ''' Testo della nota è stato inserito nella cella.
        ''' </summary>
        Public Event TestoNotaInserito(testo As Core.CampoTraducibile)
        ''' <summary>
        ''' Scelta Dll'utente del tasto di shourcut ,individuato dall'app con il controllo di editing
        ''' </summary>
        Private SequenzaShortcut As String

        ''' <summary>
        ''' Incidca se si sta premendo ancora il tasto ctrl 
        ''' </summary>
        Private RecordingShortcut As Boolean

        ''' <summary>
        ''' Editor in cui è visualizzato il modello nota attivo.
        ''' IMPORTANTE: si aggancia questa variabile ai due eventi KeyUp e KeyDown
        ''' mentre si rimuove quando l'editor non è più visibile.
        ''' </summary>
        Private ViewActiveEditor As BaseEdit

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        ''' <param name="gridView">GridView in cui si deve utilizzare la gestione dei modelli note</param>
        ''' <param name="notaGridColumn">Colonna della griglia contenente l'nota su cui si vuole applicare l'inserimento del testo nota. </param>
        ''' <param name="tipoOggetto">Tipo dell'oggetto di riferimento (ad esempio, la LineaSped </param>
        Public Sub New(gridView As ColumnView, notaGridColumn As GridColumn, tipoOggetto As TOggetto, srvModelliNota As Servizi.Note.ServiziModelloNotaBase(Of TOggetto))
            ' The grid is held WithEvents, so assigning it here attaches the ShownEditor and
            ' HiddenEditor handlers below.
            _GridView = gridView
            _NotaGridColumn = notaGridColumn
            _TipoOggetto = tipoOggetto
            _SrvModelliNota = srvModelliNota

        End Sub

        Private Sub _GridView_ShownEditor(sender As Object, e As EventArgs) Handles _GridView.ShownEditor
            ' Only an editable editor in the note column gets the key handlers. Other columns and
            ' read-only cells never start a shortcut sequence.
            If _GridView.FocusedColumn Is _NotaGridColumn AndAlso Not _GridView.ActiveEditor.Properties.ReadOnly Then
                ViewActiveEditor = _GridView.ActiveEditor
                ' The handlers go on the editor instance, not on the grid, so they only see keys
                ' typed while that cell is being edited.
                AddHandler ViewActiveEditor.KeyDown, AddressOf CellTestoKeyDown
                AddHandler ViewActiveEditor.KeyUp, AddressOf CellTestoKeyUp
                'lancia l'evento per PERMETTERE al controllo che usa le note di decidere cosa fare.
                RaiseEvent GridViewShownEditor()
            End If
        End Sub

        Private Sub _GridView_HiddenEditor(sender As Object, e As EventArgs) Handles _GridView.HiddenEditor
            'rimuove le opzioni switch se presenti.
            If ViewActiveEditor IsNot Nothing Then
                RemoveHandler ViewActiveEditor.KeyDown, AddressOf CellTestoKeyDown
                RemoveHandler ViewActiveEditor.KeyUp, AddressOf CellTestoKeyUp
                ViewActiveEditor = Nothing
            End If
        End Sub

        Private Sub CellTestoKeyDown(sender As Object, e As KeyEventArgs)
            ' Pressing Ctrl alone, without Alt or Shift, starts a new sequence and discards any
            ' digits left over.
            If e.KeyCode = Keys.ControlKey And Not e.Alt And Not e.Shift Then
                SequenzaShortcut = ""
                RecordingShortcut = True
            End If
        End Sub

        ''' <summary>
        ''' La scelta rapida inizia solo se: la prossimo lettera è la prima di una sequenza e c'è un inserimento aututomatico
        ''' in questa casella di testo, oppure non è ancora iniziata una selezione
        ''' </summary>
        Private Sub CellTestoKeyUp(sender As Object, e As KeyEventArgs)
            ' Digits are collected on key up, so a digit counts only if it is released before
            ' Ctrl. Ctrl down, 1, 2, Ctrl up gives "12". If Ctrl is released before the 1 key, the
            ' sequence stays empty and nothing is inserted.
            If RecordingShortcut Then
                If e.KeyCode = Keys.ControlKey And Not e.Alt And Not e.Shift Then
                    Try
                        ' A bare Ctrl press and release collects no digits and does no lookup.
                        If Not String.IsNullOrWhiteSpace(SequenzaShortcut) Then
                            InserisciTestoDaShortcut(SequenzaShortcut)
                        End If
                    Finally
                        ' This runs even when the lookup or a listener throws, so recording always
                        ' stops once Ctrl is released.
                        RecordingShortcut = False
                        SequenzaShortcut = ""
                    End Try
                Else
                    ' Top-row and keypad digits map to the same character. Any other key is
                    ' ignored and does not end recording.
                    Select Case e.KeyCode
                        Case Keys.NumPad0, Keys.D0
                            SequenzaShortcut &= "0"
                        Case Keys.NumPad1, Keys.D1
                            SequenzaShortcut &= "1"
                        Case Keys.NumPad2, Keys.D2
                            SequenzaShortcut &= "2"
                        Case Keys.NumPad3, Keys.D3
                            SequenzaShortcut &= "3"
                        Case Keys.NumPad4, Keys.D4
                            SequenzaShortcut &= "4"
                        Case Keys.NumPad5, Keys.D5
                            SequenzaShortcut &= "5"
                        Case Keys.NumPad6, Keys.D6
                            SequenzaShortcut &= "6"
                        Case Keys.NumPad7, Keys.D7
                            SequenzaShortcut &= "7"
                        Case Keys.NumPad8, Keys.D8
                            SequenzaShortcut &= "8"
                        Case Keys.NumPad9, Keys.D9
                            SequenzaShortcut &= "9"
                    End Select
                End If
            End If
        End Sub
        Private Sub InserisciTestoDaShortcut(SequenzaShortcut As String)
            ' Several note models may share a sequence, and only the first one returned is used.
            ' With no match there is no event and no change.
            Dim ListaRicerca As IList(Of Core.Note.ModelloNota(Of TOggetto)) = _SrvModelliNota.GetByTastoSceltaRapida(_TipoOggetto, SequenzaShortcut)
            If ListaRicerca.Any Then
                ' This is raised before the focus checks in InserisciTestoNota, so listeners hear
                ' of the selection even when nothing ends up inserted.
                RaiseEvent ModelloNotaSelezionato(ListaRicerca.First.Testo)
                InserisciTestoNota(ListaRicerca.First.Testo)
            End If
        End Sub
        Private Sub InserisciTestoNota(testo As Core.CampoTraducibile)
            ' Focus may have moved since the editor was hooked. Text is inserted only on a data
            ' row or the new-item row, and only while the note column is focused.
            If (_GridView.IsDataRow(_GridView.FocusedRowHandle) Or _GridView.IsNewItemRow(_GridView.FocusedRowHandle)) AndAlso _GridView.FocusedColumn Is _NotaGridColumn Then
                Dim sovrascriviComportamentoPredefinito As Boolean = False
                ' A listener sets the ByRef flag to True to do the insertion itself. With several
                ' handlers, the value left by the last one decides.
                RaiseEvent PrimaDiInserireTestoNota(testo, sovrascriviComportamentoPredefinito)
                If Not sovrascriviComportamentoPredefinito Then
                    ' This writes the standard text as the whole cell value, replacing what was
                    ' there rather than inserting at the caret.
                    _GridView.SetRowCellValue(_GridView.FocusedRowHandle, _GridView.FocusedColumn, testo.ValoreStandard)
                End If
                ' This is raised whether the default write ran or a listener took over.
                RaiseEvent TestoNotaInserito(testo)
            End If
        End Sub
    End Class

End Namespace
