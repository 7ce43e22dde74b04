Imports System.IO
Imports CrystalDecisions.Shared
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO
Imports Xunit

''' <summary>Prints through the report engine (its stand-in): a user's report file, its connection, its PDF.</summary>
Public Class ReportTests

    Private Shared Function FileReport() As String
        Dim percorso = Path.Combine(Path.GetTempPath(), "Registro_" & Guid.NewGuid().ToString("N") & ".rpt")
        File.WriteAllBytes(percorso, {0})
        Return percorso
    End Function

    ''' <summary>
    ''' A user's report file pointed at the company database, given rows and parameters as the fiscal prints do:
    ''' the PDF it exports holds them, and GetLastPageNumber, which numbers the pages of a definitive print, counts its pages.
    ''' </summary>
    <Fact>
    Public Sub LoadReportFromFile_EsportaInPdf_ParametriERighe()
        Dim connessione As New Parametri.ParametriConnessioneDb With {.Utente = "sa", .Password = "segreta"}
        Dim rpt = ServiziCrystalReport.LoadReportFromFile(FileReport(), connessione, "SRV01", "SBODEMOIT")
        Dim dati As New DataSet
        Dim righe = dati.Tables.Add("Registro")
        righe.Columns.Add("Conto", GetType(String))
        righe.Columns.Add("Importo", GetType(Decimal))
        For i = 1 To 120
            righe.Rows.Add("C" & i, i * 1.5D)
        Next
        rpt.SetDataSource(dati)
        rpt.SetParameterValue("CompanyName", "Azienda Prova Srl")
        rpt.SetParameterValue("DataDa", New Date(2025, 1, 31))

        Dim stampa As Byte()
        Using flusso = rpt.ExportToStream(ExportFormatType.PortableDocFormat), copia As New MemoryStream
            flusso.CopyTo(copia)
            stampa = copia.ToArray()
        End Using

        Dim documento = Pdf.Apri(stampa)
        Assert.Equal(2, documento.PageCount)
        Assert.Equal(documento.PageCount, ServiziCrystalReport.GetLastPageNumber(rpt))
        Dim testo = Pdf.Testo(documento)
        Assert.Contains("CompanyName: Azienda Prova Srl", testo)
        Assert.Contains("DataDa: 31/01/2025", testo)
        Assert.Contains("  C1 | 1.5" & vbLf, testo)
        Assert.Contains("  C120 | 180.0", testo)
        Dim connessioneReport = Assert.Single(rpt.DataSourceConnections)
        Assert.Equal({"SRV01", "SBODEMOIT", "sa"}, {connessioneReport.ServerName, connessioneReport.DatabaseName, connessioneReport.UserID})
    End Sub

    ''' <summary>
    ''' A connection string wins over server and database; with no credentials nor string set the report keeps its
    ''' own connection; a file that is not there stops the print.
    ''' </summary>
    <Fact>
    Public Sub LoadReportFromFile_StringaConnessione_NessunaImpostazione_FileMancante()
        Dim conStringa As New Parametri.ParametriConnessioneDb With {.StringaConnessione = "DSN=Ring", .IntegratedSecurity = True}
        Dim connessione = Assert.Single(ServiziCrystalReport.LoadReportFromFile(FileReport(), conStringa, "SRV01", "SBODEMOIT").DataSourceConnections)
        Assert.Equal("DSN=Ring", connessione.LogonProperties("Connection String"))
        Assert.Equal("", connessione.ServerName)

        connessione = Assert.Single(ServiziCrystalReport.LoadReportFromFile(FileReport(), New Parametri.ParametriConnessioneDb With {.IntegratedSecurity = True}, "SRV01", "SBODEMOIT").DataSourceConnections)
        Assert.Equal("", connessione.ServerName)
        Assert.Empty(connessione.LogonProperties)

        Dim mancante = Path.Combine(Path.GetTempPath(), "manca_" & Guid.NewGuid().ToString("N") & ".rpt")
        Dim ex = Assert.Throws(Of ApplicationException)(Function() ServiziCrystalReport.LoadReportFromFile(mancante, conStringa, "SRV01", "SBODEMOIT"))
        Assert.Equal(String.Format("File '{0}' inesistente.", mancante), ex.Message)
    End Sub

End Class
