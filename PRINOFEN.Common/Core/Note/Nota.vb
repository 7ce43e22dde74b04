' Note of one category built from detail lines, which GetNotaStringa flattens into a single
' string.
Imports Newtonsoft.Json

Namespace Core.Note
    Public Class Nota(Of TCategoria As Structure)
        <JsonIgnore()>
        Public Property Id As Integer = -1

        Public Property Categoria As TCategoria

        Public Property Dettagli As IList(Of NotaDettaglio) = New List(Of NotaDettaglio)

        Public Function GetNotaStringa(separatore As String, separatoreEvidenzia As String) As String
            Dim nota As String = String.Empty
            ' Without a highlight separator the texts are joined in list order. Otherwise they are
            ' sorted by Posizione, and each gets the highlight separator followed by E or N for
            ' its flag.
            If String.IsNullOrWhiteSpace(separatoreEvidenzia) Then
                nota = String.Join(separatore, Dettagli.Select(Function(n) n.Testo.ValoreStandard))
            Else
                For Each det In Dettagli.OrderBy(Function(n) n.Posizione)
                    nota &= separatore & det.Testo.ValoreStandard & separatoreEvidenzia & CStr(IIf(det.Evidenzia, "E", "N"))
                Next

                ' Removes the leading separator. For example, details a (highlighted) and b with
                ' ";" and "|" give ";a|E;b|N", which becomes "a|E;b|N".
                If nota.Length > separatore.Length Then nota = nota.Substring(separatore.Length)
            End If
            Return nota
        End Function

    End Class
End Namespace
