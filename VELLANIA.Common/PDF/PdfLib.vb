Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace Global.IBCommon.PDF

    ''' <summary>
    ''' The add-on's PDF helpers (PDFsharp): page count, joining files, a line of text at the foot of every page, shrinking
    ''' the pages' content.
    ''' </summary>
    Public NotInheritable Class PdfLib

        Private Const MARGINE_PIEDE As Double = 12

        Private Sub New()
        End Sub

        Public Shared Function GetPageCount(ByVal fileName As String) As Integer
            Using doc = PdfReader.Open(fileName, PdfDocumentOpenMode.Import)
                Return doc.PageCount
            End Using
        End Function

        ''' <summary>
        ''' Writes to outputFile the pages of files, one file after the other in their order.
        ''' </summary>
        Public Shared Sub ConcatenaPdf(ByVal files() As String, ByVal outputFile As String)
            Using output As New PdfDocument()
                For Each f In files
                    Using input = PdfReader.Open(f, PdfDocumentOpenMode.Import)
                        For Each pagina As PdfPage In input.Pages
                            output.AddPage(pagina)
                        Next
                    End Using
                Next
                output.Save(outputFile)
            End Using
        End Sub

        ''' <summary>
        ''' Writes testo, centred, at the foot of every page of the file (the file is changed in place).
        ''' </summary>
        Public Shared Sub InserisciTestoInfondo(ByVal fileName As String, ByVal testo As String, ByVal fontName As String, ByVal fontSize As Double, ByVal bold As Boolean)
            UsaFontDelSistema()
            Dim font As New XFont(fontName, fontSize, If(bold, XFontStyleEx.Bold, XFontStyleEx.Regular))
            Using doc = PdfReader.Open(fileName, PdfDocumentOpenMode.Modify)
                For Each pagina As PdfPage In doc.Pages
                    Using gfx = XGraphics.FromPdfPage(pagina, XGraphicsPdfPageOptions.Append)
                        Dim riga As New XRect(0, pagina.Height.Point - MARGINE_PIEDE - fontSize, pagina.Width.Point, fontSize + 2)
                        gfx.DrawString(testo, font, XBrushes.Black, riga, XStringFormats.Center)
                    End Using
                Next
                doc.Save(fileName)
            End Using
        End Sub

        ''' <summary>
        ''' Shrinks the content of every page of the file by fattore (0.97: to 97%), pages keeping their size: the content stays
        ''' centred at the top, leaving room at the foot (the file is changed in place).
        ''' </summary>
        Public Shared Sub Ridimensiona(ByVal fileName As String, ByVal fattore As Decimal)
            Dim f = CDbl(fattore)
            Dim temp = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(fileName)), System.IO.Path.GetRandomFileName() & ".pdf")
            Using form = XPdfForm.FromFile(fileName)
                Using output As New PdfDocument()
                    For n = 1 To form.PageCount
                        form.PageNumber = n
                        Dim pagina = output.AddPage()
                        pagina.Width = XUnit.FromPoint(form.PointWidth)
                        pagina.Height = XUnit.FromPoint(form.PointHeight)
                        Using gfx = XGraphics.FromPdfPage(pagina)
                            Dim larghezza = form.PointWidth * f
                            gfx.DrawImage(form, New XRect((form.PointWidth - larghezza) / 2, 0, larghezza, form.PointHeight * f))
                        End Using
                    Next
                    output.Save(temp)
                End Using
            End Using
            System.IO.File.Copy(temp, fileName, True)
            System.IO.File.Delete(temp)
        End Sub

        ''' <summary>
        ''' PDFsharp finds fonts by itself only on Windows: elsewhere, unless a resolver is already set, fonts come from the
        ''' machine's TrueType files (the family's own file when there is one, else a sans-serif one).
        ''' </summary>
        Private Shared Sub UsaFontDelSistema()
            If GlobalFontSettings.FontResolver Is Nothing AndAlso GlobalFontSettings.FallbackFontResolver Is Nothing _
               AndAlso Environment.OSVersion.Platform <> PlatformID.Win32NT Then
                GlobalFontSettings.FallbackFontResolver = New FontDelSistema()
            End If
        End Sub

        Private NotInheritable Class FontDelSistema
            Implements IFontResolver

            Private Shared ReadOnly _files As List(Of String) = CercaFile()

            Private Shared Function CercaFile() As List(Of String)
                Return {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts"} _
                    .Where(Function(d) d <> "" AndAlso System.IO.Directory.Exists(d)) _
                    .SelectMany(Function(d) System.IO.Directory.EnumerateFiles(d, "*.ttf", System.IO.SearchOption.AllDirectories)) _
                    .OrderBy(Function(f) f, StringComparer.Ordinal).ToList()
            End Function

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Dim nome = familyName.Replace(" ", "")
                Dim file = If(_files.FirstOrDefault(Function(f) System.IO.Path.GetFileNameWithoutExtension(f).Equals(nome, StringComparison.OrdinalIgnoreCase)),
                              If(_files.FirstOrDefault(Function(f) System.IO.Path.GetFileName(f).Equals("DejaVuSans.ttf", StringComparison.OrdinalIgnoreCase)), _files.FirstOrDefault()))
                Return If(file Is Nothing, Nothing, New FontResolverInfo(file, bold, italic))
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(faceName)
            End Function
        End Class

    End Class

End Namespace
