' Splits a document's VAT across its lines. Each line's tax is computed from its own taxable
' amount and rate. Then, for each VAT code, the difference between the VAT summary's tax and the
' sum of that code's line taxes is added to one line, so the lines add up to the summary. The
' summary is either supplied by the caller or built by grouping the lines by code and rate; the
' three-argument GetCalcoloImpostaDettagli builds it and delegates to the four-argument one. With
' algebraic VAT on, lines with a negative taxable amount are grouped, checked and balanced apart
' from the rest. The result maps each caller line object to its final tax.
Imports PRINOFEN.Common.ErpHelper.IvaBuilder

Namespace ErpHelper
    Public Class CalcoloIvaHelper

        ''' <summary>
        ''' Input line. Dettaglio is the caller's own object and is handed back untouched as the key
        ''' of the result dictionary.
        ''' </summary>
        Public Class DettaglioDocumento

            Public Sub New(ByVal dettaglio As Object, ByVal imponibile As Decimal, ByVal codIva As String, ByVal aliquota As Decimal)
                _Dettaglio = dettaglio
                _Imponibile = imponibile
                _CodIva = codIva
                _Aliquota = aliquota
            End Sub

            Public ReadOnly Property Dettaglio As Object
            Public ReadOnly Property Imponibile As Decimal
            Public ReadOnly Property CodIva As String
            Public ReadOnly Property Aliquota As Decimal
        End Class

        ''' <summary>
        ''' Summary row built from grouped lines. The taxable amount goes through
        ''' NumeriHelper.Arrotonda with the currency decimals once, at construction, and Imposta is
        ''' recomputed from that stored amount on every read.
        ''' </summary>
        Private Class RiepilogoIvaAutomaticoDettaglio

            Friend Sub New(ByVal codIva As String, ByVal imponib As Decimal, ByVal aliq As Decimal, ByVal decimaliValuta As Integer)
                MyBase.New()
                _CodiceIva = codIva
                _Imponibile = NumeriHelper.Arrotonda(imponib, decimaliValuta)
                _Aliquota = aliq
                _DecimaliValuta = decimaliValuta
            End Sub

            Private _DecimaliValuta As Integer
            Private _CodiceIva As String = String.Empty
            Private _Imponibile As Decimal
            Private _Aliquota As Decimal

            Friend ReadOnly Property CodiceIva() As String
                Get
                    Return _CodiceIva
                End Get
            End Property
            Friend ReadOnly Property Imponibile() As Decimal
                Get
                    Return _Imponibile
                End Get
            End Property
            Friend ReadOnly Property Aliquota() As Decimal
                Get
                    Return _Aliquota
                End Get
            End Property
            Friend ReadOnly Property Imposta() As Decimal
                Get
                    Return NumeriHelper.CalcolaPercentualeImporto(Imponibile, Aliquota, _DecimaliValuta)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Summary row whose Imposta is taken as given rather than derived. The four-argument
        ''' overload uses it as the total that a code's line taxes must reach.
        ''' </summary>
        Public Class RiepilogoIvaManualeDettaglio
            Public Sub New(ByVal codIva As String, ByVal imponib As Decimal, ByVal aliq As Decimal, ByVal imposta As Decimal)
                MyBase.New()
                _CodiceIva = codIva
                _Imponibile = imponib
                _Aliquota = aliq
                _Imposta = imposta
            End Sub

            Private _CodiceIva As String = String.Empty
            Private _Imponibile As Decimal
            Private _Aliquota As Decimal
            Private _Imposta As Decimal

            Public ReadOnly Property CodiceIva() As String
                Get
                    Return _CodiceIva
                End Get
            End Property
            Public ReadOnly Property Imponibile() As Decimal
                Get
                    Return _Imponibile
                End Get
            End Property
            Public ReadOnly Property Aliquota() As Decimal
                Get
                    Return _Aliquota
                End Get
            End Property
            Public ReadOnly Property Imposta() As Decimal
                Get
                    Return _Imposta
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Mutable working copy of a line. Because it is a class, the instance picked in the
        ''' balancing loops is the same one stored in the list, so adding the difference to it
        ''' changes what ends up in the result.
        ''' </summary>
        Private Class DettaglioDocumentoImposta
            Friend Property Dettaglio As Object
            Friend Property CodIva As String
            Friend Property Imponibile As Decimal
            Friend Property Imposta As Decimal
        End Class

        ''' <summary>
        ''' Groups on code and rate together and sums the taxable amounts. The returned sequence is
        ''' a deferred LINQ query, evaluated only when enumerated. A code that appears with two
        ''' rates yields two rows, which the four-argument overload then rejects as a duplicate
        ''' code.
        ''' </summary>
        Private Shared Function GetRiepilogoIva(ByVal usaIvaAlgebrica As Boolean, _
                                                ByVal dettagliDoc As IEnumerable(Of DettaglioDocumento), _
                                                ByVal numeroDecimaliTotaleValuta As Integer) As IEnumerable(Of RiepilogoIvaAutomaticoDettaglio)

            Dim dettagliIvaPositivi As IEnumerable(Of RiepilogoIvaAutomaticoDettaglio)
            Dim dettagliIvaNegativi As IEnumerable(Of RiepilogoIvaAutomaticoDettaglio)
            If Not usaIvaAlgebrica Then
                ' Non-algebraic: positive and negative lines of the same code and rate net out
                ' into one row, e.g. amounts 100 and -30 give a single row of 70.
                Return dettagliDoc.GroupBy(Function(det) New With {Key det.CodIva, Key det.Aliquota}, _
                                                    Function(a, b) New With {Key a.CodIva, .Aliquota = a.Aliquota, .Imponibile = b.Sum(Function(det) det.Imponibile)}) _
                                           .Select(Function(a) New RiepilogoIvaAutomaticoDettaglio(a.CodIva, a.Imponibile, a.Aliquota, numeroDecimaliTotaleValuta))
            Else
                dettagliIvaPositivi = New List(Of RiepilogoIvaAutomaticoDettaglio)
                dettagliIvaNegativi = New List(Of RiepilogoIvaAutomaticoDettaglio)

                'Gestione IVA positiva OPPURE part-time dellla gestione attivata/NON attivata
                dettagliIvaPositivi = dettagliDoc.Where(Function(det) det.Imponibile >= 0) _
                                                 .GroupBy(Function(det) New With {Key det.CodIva, Key det.Aliquota}, _
                                                    Function(a, b) New With {Key a.CodIva, .Aliquota = a.Aliquota, .Imponibile = b.Sum(Function(det) det.Imponibile)}) _
                                                 .Select(Function(a) New RiepilogoIvaAutomaticoDettaglio(a.CodIva, a.Imponibile, a.Aliquota, numeroDecimaliTotaleValuta))

                'Gestione IVA negativa
                dettagliIvaNegativi = dettagliDoc.Where(Function(det) det.Imponibile < 0) _
                                                 .GroupBy(Function(det) New With {Key det.CodIva, Key det.Aliquota}, _
                                                    Function(a, b) New With {Key a.CodIva, .Aliquota = a.Aliquota, .Imponibile = b.Sum(Function(det) det.Imponibile)}) _
                                                 .Select(Function(a) New RiepilogoIvaAutomaticoDettaglio(a.CodIva, a.Imponibile, a.Aliquota, numeroDecimaliTotaleValuta))

                ' Algebraic: a code may yield two rows, one from its lines of zero or above and
                ' one from its negative lines. For example, 100 and -30 give rows of 100 and -30,
                ' each with its own tax.
                Return dettagliIvaPositivi.Concat(dettagliIvaNegativi)
            End If
        End Function

        Public Shared Function GetCalcoloImpostaDettagli(ByVal usaIvaAlgebrica As Boolean, _
                                                         ByVal dettagliDoc As IEnumerable(Of DettaglioDocumento), _
                                                         ByVal numeroDecimaliTotaleValuta As Integer) As Dictionary(Of Object, Decimal)
            ' Materialises the summary into manual rows so each tax is computed once, then
            ' delegates. The lines are thus balanced against their own grouped totals.
            Dim riepIvaCalc = GetRiepilogoIva(usaIvaAlgebrica, dettagliDoc, numeroDecimaliTotaleValuta)
            Dim riepIva = New List(Of RiepilogoIvaManualeDettaglio)()
            For Each riepIvaEl In riepIvaCalc
                riepIva.Add(New RiepilogoIvaManualeDettaglio(riepIvaEl.CodiceIva, riepIvaEl.Imponibile, riepIvaEl.Aliquota, riepIvaEl.Imposta))
            Next
            Return GetCalcoloImpostaDettagli(usaIvaAlgebrica, dettagliDoc, numeroDecimaliTotaleValuta, riepIva)
        End Function

        Public Shared Function GetCalcoloImpostaDettagli(ByVal usaIvaAlgebrica As Boolean, _
                                                         ByVal dettagliDoc As IEnumerable(Of DettaglioDocumento), _
                                                         ByVal numeroDecimaliTotaleValuta As Integer, _
                                                         ByVal riepIva As IEnumerable(Of RiepilogoIvaManualeDettaglio)) As Dictionary(Of Object, Decimal)
            ' Non-algebraic checks: each summary code must occur once, and the summary's codes
            ' must equal the line codes as a set. This guarantees that every Single below finds
            ' exactly one row and that every code has at least one line to absorb a difference.
            If Not usaIvaAlgebrica Then
                If riepIva.Select(Function(f) f.CodiceIva).Distinct.Count <> riepIva.Count Then
                    Throw New ApplicationException("Il riepilogo IVA del documento contiene più volte un codice IVA (calcolo con IVA algebrica disabilitata)")
                End If

                Dim codIva = dettagliDoc.Select(Function(f) f.CodIva)
                ' SetEquals ignores repetition, so many lines per code are allowed; only the
                ' summary side must be unique.
                If Not New HashSet(Of String)(codIva).SetEquals(riepIva.Select(Function(g) g.CodiceIva)) Then
                    Throw New ApplicationException("Il riepilogo IVA del documento non contiene gli stessi codici IVA dei dettagli del documento")
                End If
            Else
                'Cataloga dati
                Dim codIvaTestataPositivo = riepIva.Where(Function(f) f.Imponibile >= 0).Select(Function(g) g.CodiceIva)
                ' Signs are taken separately on each side: summary rows by their own Imponibile,
                ' lines by theirs, and zero counts as positive on both. So the positive summary
                ' codes must match the codes of the lines with an amount of zero or above.
                Dim codIvaDettaglioPositivo = dettagliDoc.Where(Function(f) f.Imponibile >= 0).Select(Function(g) g.CodIva)
                'Gestione IVA positiva
                If codIvaTestataPositivo.Distinct.Count() <> codIvaTestataPositivo.Count() Then
                    Throw New ApplicationException("Il riepilogo IVA del documento contiene più volte un codice IVA (calcolo con IVA algebrica abilitata - imponibile positivo)")
                ElseIf Not New HashSet(Of String)(codIvaTestataPositivo).SetEquals(codIvaDettaglioPositivo) Then
                    Throw New ApplicationException("Il riepilogo IVA del documento non contiene gli stessi codici IVA dei dettagli del documento (imponibile positivo)")
                End If

                'Cataloga dati
                Dim codIvaTestataNegativo = riepIva.Where(Function(f) f.Imponibile < 0).Select(Function(g) g.CodiceIva)
                ' The same two checks apply to the negative side. A code missing on one side, or
                ' repeated on the summary side, throws before any tax is computed.
                Dim codIvaDettaglioNegativo = dettagliDoc.Where(Function(f) f.Imponibile < 0).Select(Function(g) g.CodIva)
                'Gestione IVA negativa
                If codIvaTestataNegativo.Distinct.Count() <> codIvaTestataNegativo.Count() Then
                    Throw New ApplicationException("Il riepilogo IVA del documento contiene più volte un codice IVA (calcolo con IVA algebrica abilitata - imponibile negativo)")
                ElseIf Not New HashSet(Of String)(codIvaTestataNegativo).SetEquals(codIvaDettaglioNegativo) Then
                    Throw New ApplicationException("Il riepilogo IVA del documento non contiene gli stessi codici IVA dei dettagli del documento (imponibile negativo)")
                End If
            End If

            ' Computes each line's provisional tax from its own amount and rate, via
            ' NumeriHelper.CalcolaPercentualeImporto with the currency decimals. These values are
            ' what the summary totals are compared against.
            Dim listaDettImp = New List(Of DettaglioDocumentoImposta)
            For Each det In dettagliDoc
                Dim detImp = New DettaglioDocumentoImposta()
                detImp.Dettaglio = det.Dettaglio
                detImp.CodIva = det.CodIva
                detImp.Imponibile = det.Imponibile
                detImp.Imposta = NumeriHelper.CalcolaPercentualeImporto(det.Imponibile, det.Aliquota, numeroDecimaliTotaleValuta)
                listaDettImp.Add(detImp)
            Next

            Dim result = New Dictionary(Of Object, Decimal)
            Dim lastDettaglioImpostaProvv As DettaglioDocumentoImposta = Nothing
            If Not usaIvaAlgebrica Then
                ' For each summary code, diffTot is the summary tax minus the sum of that code's
                ' line taxes, and the whole difference goes to a single line. E.g. line taxes
                ' 2.20, 1.10 and 0.33 sum to 3.63; against a summary tax of 3.64, diffTot is 0.01
                ' and is added to the 2.20 line.
                For Each codIva In riepIva.Select(Function(f) f.CodiceIva)
                    Dim totaleCalcolato = listaDettImp.Where(Function(f) f.CodIva = codIva).Sum(Function(f) f.Imposta)
                    Dim totaleIva = riepIva.Where(Function(f) f.CodiceIva = codIva).Single.Imposta
                    Dim diffTot = totaleIva - totaleCalcolato
                    If diffTot <> 0 Then
                        ' Non-algebraic mode picks the line with the largest absolute tax. OrderBy
                        ' is stable, so on a tie the difference goes to the last such line in
                        ' input order.
                        lastDettaglioImpostaProvv = listaDettImp.Where(Function(f) f.CodIva = codIva).OrderBy(Function(f) Math.Abs(f.Imposta)).Last
                        lastDettaglioImpostaProvv.Imposta += diffTot
                    End If
                Next
            Else
                'Gestione IVA positiva OPPURE part-time dello tsesso codice IVA che è sia positivo che negativo
                For Each codIva In riepIva.Where(Function(f) f.Imponibile >= 0).Select(Function(g) g.CodiceIva)
                    Dim totaleCalcolato = listaDettImp.Where(Function(f) f.Imponibile >= 0 AndAlso f.CodIva = codIva).Sum(Function(f) f.Imposta)
                    Dim totaleIva = riepIva.Where(Function(f) f.Imponibile >= 0 AndAlso f.CodiceIva = codIva).Single.Imposta
                    Dim diffTot = totaleIva - totaleCalcolato
                    If diffTot <> 0 Then
                        lastDettaglioImpostaProvv = listaDettImp.Where(Function(f) f.Imponibile >= 0 AndAlso f.CodIva = codIva).OrderBy(Function(f) Math.Abs(f.Imponibile)).Last
                        lastDettaglioImpostaProvv.Imposta += diffTot
                    End If
                Next
                'Gestione IVA negativa
                For Each codIva In riepIva.Where(Function(f) f.Imponibile < 0).Select(Function(g) g.CodiceIva)
                    Dim totaleCalcolato = listaDettImp.Where(Function(f) f.Imponibile < 0 AndAlso f.CodIva = codIva).Sum(Function(f) f.Imposta)
                    Dim totaleRiepIva = riepIva.Where(Function(f) f.Imponibile < 0 AndAlso f.CodiceIva = codIva).Single.Imposta
                    Dim diffTot = totaleRiepIva - totaleCalcolato
                    If diffTot <> 0 Then
                        lastDettaglioImpostaProvv = listaDettImp.Where(Function(f) f.Imponibile < 0 AndAlso f.CodIva = codIva).OrderBy(Function(f) Math.Abs(f.Imponibile)).Last
                        lastDettaglioImpostaProvv.Imposta += diffTot
                    End If
                Next
            End If
            ' Emits lines in input order with their final tax. Dictionary.Add throws if two lines
            ' share the same Dettaglio object or if one is Nothing. Empty input gives an empty
            ' dictionary.
            For Each imp In listaDettImp
                result.Add(imp.Dettaglio, imp.Imposta)
            Next
            Return result
        End Function

    End Class

End Namespace
