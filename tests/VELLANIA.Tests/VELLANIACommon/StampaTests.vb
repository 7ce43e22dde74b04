Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports IBCommon.PDF
Imports VELLANIA.Common.UI
Imports Xunit

''' <summary>Print previews and the add-on's PDF helpers.</summary>
<Collection("Azienda")>
Public Class StampaTests

    Private Shared Function Report(righe As Integer) As ReportDocument
        Dim dati As New DataTable("Registro")
        dati.Columns.Add("Conto", GetType(String))
        For i = 1 To righe
            dati.Rows.Add("C" & i)
        Next
        Dim rpt As New ReportDocument()
        rpt.SetDataSource(dati)
        Return rpt
    End Function

    Private Shared Function FilePdf(righe As Integer) As String
        Dim percorso = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        Report(righe).ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, percorso)
        Return percorso
    End Function

    ''' <summary>
    ''' A report previewed as an external PDF: exported to a file named after the title (a character a file name cannot
    ''' hold replaced), its pages counted, the file handed to the browser client.
    ''' </summary>
    <Fact>
    Public Sub MostraReport_PdfEsterno_FileEPagine()
        Azienda.Client()
        SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Browser
        Try
            ServiziAnteprimaStampa.MostraReport(Report(120), "Registro 1/2", True)
        Finally
            SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Desktop
        End Try

        Dim riga = Azienda.Uscita.ToString().Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Single(Function(r) r.Contains("file sent to the browser: "))
        Dim file = riga.Substring(riga.IndexOf(": ") + 2)
        Assert.StartsWith(Path.Combine(Path.GetTempPath(), "Registro 1_2_"), file)
        Assert.Equal(2, ServiziAnteprimaStampa.TotalPages)
        Assert.Equal(2, PdfLib.GetPageCount(file))
    End Sub

    ''' <summary>
    ''' Archived attachments as the archive prints them: files joined in order, then each page's content shrunk and a
    ''' line of text written at its foot; no page is lost and the pages keep their size.
    ''' </summary>
    <Fact>
    Public Sub PdfLib_Concatena_Ridimensiona_TestoInFondo()
        Dim primo = FilePdf(120)
        Dim secondo = FilePdf(1)
        Dim unito = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")

        PdfLib.ConcatenaPdf({primo, secondo}, unito)
        Assert.Equal(3, PdfLib.GetPageCount(unito))

        PdfLib.Ridimensiona(unito, 0.97D)
        PdfLib.InserisciTestoInfondo(unito, "Fattura 15 - Conto: 601000", "Verdana", 8, True)

        Dim documento = Pdf.Apri(File.ReadAllBytes(unito))
        Assert.Equal(3, documento.PageCount)
        Dim originale = Pdf.Apri(File.ReadAllBytes(primo)).Pages(0)
        Assert.Equal(originale.Width.Point, documento.Pages(0).Width.Point, 3)
        Assert.Equal(originale.Height.Point, documento.Pages(0).Height.Point, 3)
        For Each pagina As PdfSharp.Pdf.PdfPage In documento.Pages
            Assert.Contains("Fattura 15 - Conto: 601000", Pdf.TestoPagina(pagina))
        Next
    End Sub

End Class
