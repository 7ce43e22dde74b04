' Shows a Crystal Reports document as a print preview in one of three ways: inside SAP through a
' CrystalViewer, in a Shell.Explorer ActiveX, or as a PDF opened outside the add-on. The
' MostraReport overloads store the report, title and view type in shared fields, and ShowPreview
' dispatches on the view type. Each path also records the page count, which TotalPages returns
' afterwards. Because the fields are shared, they always hold only the most recent preview.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports SAPbouiCOM
Imports System.Diagnostics
Imports System.IO
Imports PRINOFEN.Common.AppFX.Extensions

Namespace UI
    Public Class ServiziAnteprimaStampa

        Public Enum EnumViewType
            CrystalReportViewer
            PdfViewer
            ExternalPdfViewer
        End Enum

        Private Shared Actx As ActiveX
        Private Shared Viewer As Object
        Private Shared _Rpt As ReportDocument
        Private Shared _Titolo As String
        Private Shared _ViewType As EnumViewType

        Private Shared _TotalPages As Integer

        Private Shared Sub MostraReport(ByVal r As ReportDocument, ByVal titolo As String, ByVal viewType As EnumViewType)

            _Rpt = r
            _Titolo = titolo
            _ViewType = viewType
            ShowPreview()

        End Sub

        ''' <summary>
        ''' viewAsPDF chooses the external PDF path; the embedded PdfViewer path can be reached only
        ''' through the private overload.
        ''' </summary>
        Public Shared Sub MostraReport(r As ReportDocument, titolo As String, viewAsPDF As Boolean)

            Dim viewtype As EnumViewType = EnumViewType.CrystalReportViewer
            If viewAsPDF Then
                viewtype = EnumViewType.ExternalPdfViewer
            End If
            MostraReport(r, titolo, viewtype)

        End Sub

        Public Shared Sub MostraReport(ByVal r As ReportDocument, ByVal titolo As String)

            _Rpt = r
            _Titolo = titolo
            _ViewType = EnumViewType.CrystalReportViewer
            ShowPreview()

        End Sub

        Private Shared Sub ShowPreview()

            ' Any value not listed leaves the preview unshown and TotalPages unchanged.
            Select Case _ViewType
                Case EnumViewType.PdfViewer
                    ShowPdfpreview()
                Case EnumViewType.ExternalPdfViewer
                    ShowExternalPdfpreview()
                Case EnumViewType.CrystalReportViewer
                    ShowCrPreview()
            End Select

        End Sub

        Private Shared Sub ShowCrPreview()

            Dim CrysForm As New CrystalViewer(_Titolo, "") With {
                    .Report = _Rpt
                }
            CrysForm.LoadToSap()
            _TotalPages = CrysForm.TotalPages

        End Sub

        Private Shared Sub ShowPdfpreview()

            ' GetTempFileName creates an empty .tmp file, and the PDF is then written to the same
            ' name with a .pdf extension instead.
            Dim tempFileName As String = Path.GetTempFileName
            tempFileName = Path.ChangeExtension(tempFileName, "pdf")
            _Rpt.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.[PortableDocFormat], tempFileName)
            _TotalPages = IBCommon.PDF.PdfLib.GetPageCount(tempFileName)

            Actx.ClassID = "Shell.Explorer.2"
            Viewer = Actx.Object()
            Viewer.Navigate(tempFileName)


        End Sub

        Private Shared Sub ShowExternalPdfpreview()

            Dim tempFileName As String

            ' The title, made safe for a file name, is followed by a random part so repeated
            ' previews of the same report do not overwrite each other.
            tempFileName = _Titolo.ReplaceInvalidFileNameCharacters("_")
            tempFileName = tempFileName & "_" & Path.GetRandomFileName
            ' GetRandomFileName returns a name with its own extension, which is replaced here; for
            ' example, Fattura_ab12cd34.xyz becomes Fattura_ab12cd34.pdf in the temp folder.
            tempFileName = Path.ChangeExtension(tempFileName, "pdf")
            tempFileName = Path.Combine(Path.GetTempPath(), tempFileName)

            _Rpt.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.[PortableDocFormat], tempFileName)
            _TotalPages = IBCommon.PDF.PdfLib.GetPageCount(tempFileName)

            ' The browser client receives the file through SendFileToBrowser; in the desktop
            ' client Process.Start opens it with the application the shell associates with .pdf.
            If AddOn.sboApp.ClientType = BoClientType.ct_Browser Then
                AddOn.sboApp.SendFileToBrowser(tempFileName)
            Else
                Process.Start(tempFileName)
            End If

        End Sub

        Public Shared ReadOnly Property TotalPages As Integer
            Get
                Return _TotalPages
            End Get
        End Property

    End Class

End Namespace
