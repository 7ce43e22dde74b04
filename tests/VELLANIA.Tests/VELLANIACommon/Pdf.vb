Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects
Imports PdfSharp.Pdf.IO

''' <summary>Reads a PDF back: its pages, and the text of its pages, one drawn string a line.</summary>
Friend Module Pdf

    ''' <summary>
    ''' Import mode opens the bytes only to read or copy pages; nothing here saves the document
    ''' back.
    ''' </summary>
    Function Apri(pdf As Byte()) As PdfDocument
        Return PdfReader.Open(New MemoryStream(pdf), PdfDocumentOpenMode.Import)
    End Function

    Function Testo(documento As PdfDocument) As String
        Dim righe As New List(Of String)
        For Each pagina As PdfPage In documento.Pages
            Raccogli(ContentReader.ReadContent(pagina), righe)
        Next
        ' The lines of all pages are joined with LF alone, so nothing marks where one page ends.
        Return String.Join(vbLf, righe)
    End Function

    Function TestoPagina(pagina As PdfPage) As String
        Dim righe As New List(Of String)
        Raccogli(ContentReader.ReadContent(pagina), righe)
        Return String.Join(vbLf, righe)
    End Function

    ''' <summary>
    ''' Walks a page's content depth-first: each string adds its own line, and sequences and
    ''' operator operands are walked in order. A text array holding several strings therefore gives
    ''' several lines.
    ''' </summary>
    Private Sub Raccogli(oggetto As CObject, righe As List(Of String))
        If TypeOf oggetto Is CString Then righe.Add(DirectCast(oggetto, CString).Value)
        If TypeOf oggetto Is CSequence Then
            For Each figlio In DirectCast(oggetto, CSequence)
                Raccogli(figlio, righe)
            Next
        End If
        If TypeOf oggetto Is COperator Then Raccogli(DirectCast(oggetto, COperator).Operands, righe)
    End Sub

End Module
