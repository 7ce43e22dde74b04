' Abstract base for services that keep notes per object, each note made of detail rows ordered by
' Posizione. Subclasses supply storage, lookup, duplication and appending. This class holds the
' validation rule and the in-memory editing helpers InserisciNota and UnisciNote, which shift
' positions so the rows stay numbered without gaps or duplicates.
Namespace Servizi.Note

    ''' <summary>
    ''' Gestione note.
    ''' </summary>
    ''' <typeparam name="TOggetto"></typeparam>
    Public MustInherit Class ServiziNotaBase(Of TOggetto As Structure, TCategoria As Structure)

#Region "Membri"

        Protected _MessaggioValidazione As String

#End Region

#Region "Costruttore"

        Protected Sub New()
        End Sub

#End Region

#Region "Proprieta"

        Public ReadOnly Property MessaggioValidazione As String
            Get
                Return _MessaggioValidazione
            End Get
        End Property

#End Region

#Region "Metodi Pubblici"

        Public MustOverride Function GetNoteOggetto(tipoOggetto As TOggetto, chiaveOggetto As String) As IList(Of Core.Note.Nota(Of TCategoria))

        Public MustOverride Function GetByKey(tipoOggetto As TOggetto, categoria As TCategoria, chiaveOggetto As String) As Core.Note.Nota(Of TCategoria)

        Public MustOverride Sub Salva(note As IList(Of Core.Note.Nota(Of TCategoria)), tipoOggetto As TOggetto, chiaveOggetto As String)

        Public MustOverride Sub Elimina(e As Core.Note.Nota(Of TCategoria))

        Public MustOverride Function GetTipiOggetto() As TOggetto()

        Public MustOverride Function GetCategorieByTipoOggetto(tipoOggetto As TOggetto) As IList(Of TCategoria)

        Public MustOverride Sub Duplica(tipoOggettoOrigine As TOggetto, categoriaOrigine As TCategoria, chiaveOrigine As String, tipoOggettoDestinazione As TOggetto, categoriaDestinazione As TCategoria, chiaveDestinazione As String, sovrascrivi As Boolean, eliminaOrigine As Boolean)

        Public MustOverride Sub AccodaNuovaRigaNota(tipoOggettoOrigine As TOggetto, categoriaOrigine As TCategoria, chiaveOrigine As String, testo As String)

        ''' <summary>
        ''' A note with no details is valid. Otherwise every detail needs a position of at least 1
        ''' and non-blank standard text, and positions must be unique: rows at 1, 2, 2 give a count
        ''' of 3 against 2 distinct values and fail.
        ''' </summary>
        Public Overridable Function Valida(e As Core.Note.Nota(Of TCategoria)) As Boolean
            _MessaggioValidazione = ""
            If (e.Dettagli.Any) Then
                For Each det In e.Dettagli
                    If det.Posizione <= 0 Then
                        _MessaggioValidazione = "Assegnare una posizione valida."
                        Return False
                    ElseIf String.IsNullOrWhiteSpace(det.Testo.ValoreStandard) Then
                        _MessaggioValidazione = "Inserire il testo della nota."
                        Return False
                    End If
                Next
                If (e.Dettagli.Count) <> (From Dett In e.Dettagli Select Dett.Posizione Distinct).Count Then
                    _MessaggioValidazione = "Esistono più note con la stessa posizione."
                    Return False
                End If
            End If

            Return True
        End Function

#End Region

#Region "Metodi Pubblici"

        ''' <summary>
        ''' Opens a slot at the selected row's position: every row at or after it moves down by one,
        ''' then the new empty row takes that position. With rows 1, 2, 3 and row 2 selected, the
        ''' old rows become 1, 3, 4 and the new row is 2; it is added after the shift, so it is not
        ''' moved itself.
        ''' </summary>
        Public Function InserisciNota(nota As Core.Note.Nota(Of TCategoria), notaDettSelezionata As Core.Note.NotaDettaglio) As Core.Note.NotaDettaglio
            Dim NotaDett As Core.Note.NotaDettaglio = New Core.Note.NotaDettaglio
            NotaDett.Posizione = notaDettSelezionata.Posizione
            For Each item As Core.Note.NotaDettaglio In nota.Dettagli
                If item.Posizione >= NotaDett.Posizione Then
                    item.Posizione += 1
                End If
            Next
            nota.Dettagli.Add(NotaDett)
            Return NotaDett
        End Function

        ''' <summary>
        ''' Merges the selected rows into the first one: each other row's text is appended on a new
        ''' line, that row is removed, and rows after it move up by one. With rows 1, 2, 3 and rows
        ''' 1 and 2 selected, row 2 joins row 1 and the old row 3 becomes 2. An empty selection
        ''' makes First throw.
        ''' </summary>
        Public Sub UnisciNote(nota As Core.Note.Nota(Of TCategoria), noteSelezionate As IList(Of Core.Note.NotaDettaglio))
            Dim NotaDettPrima As Core.Note.NotaDettaglio = noteSelezionate.First

            For Each itemSelez In noteSelezionate
                If (Not itemSelez Is NotaDettPrima) Then
                    NotaDettPrima.Testo.ValoreStandard += vbCrLf + itemSelez.Testo.ValoreStandard
                    Dim Codici As New List(Of String)
                    Dim CodiciUnione As New List(Of String)
                    For Each Trads In NotaDettPrima.Testo.Traduzioni
                        CodiciUnione.Add(Trads.Key)
                    Next

                    For Each Trads In itemSelez.Testo.Traduzioni
                        Codici.Add(Trads.Key)
                    Next

                    ' Translation codes present in both rows are joined with a line break; codes
                    ' only in the first row stay unchanged.
                    For Each Codice In CodiciUnione
                        If itemSelez.Testo.Traduzioni.ContainsKey(Codice) Then
                            NotaDettPrima.Testo.Traduzioni(Codice) += vbCrLf + itemSelez.Testo.Traduzioni(Codice)
                        End If
                    Next

                    ' Codes found only in the merged row are copied over as they are.
                    For Each Codice As String In Codici
                        If Not NotaDettPrima.Testo.Traduzioni.ContainsKey(Codice) Then
                            NotaDettPrima.Testo.Traduzioni.Add(Codice, itemSelez.Testo.Traduzioni(Codice))
                        End If
                    Next
                    nota.Dettagli.Remove(itemSelez)

                    For Each NotaDett In nota.Dettagli
                        ' The removed row's position, still held by itemSelez, decides which
                        ' remaining rows shift up to close the gap.
                        If NotaDett.Posizione >= itemSelez.Posizione Then
                            NotaDett.Posizione -= 1
                        End If
                    Next

                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
