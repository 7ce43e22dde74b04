' Previews a Crystal Reports document inside a SAP Business One form in one of three ways: in an
' embedded Crystal report viewer control, as an exported PDF shown in an embedded browser control,
' or as an exported PDF opened in the system's default program. The constructor creates an empty
' form, adds one ActiveX item that fills the client area, stores the report, title and view type,
' then picks the display path. The caller then calls Show to make the form visible. The item event
' handler keeps the viewer sized to the form and, on unload, detaches the handlers and deletes the
' recorded PDF-viewer files.
Imports SAPbouiCOM

<Obsolete()>
Partial Friend Class frmAnteprimaStampa

    ''' <summary>
    ''' The values are 0, 1 and 2. ShowPreview picks the display path from them, and any other value
    ''' shows nothing.
    ''' </summary>
    Friend Enum EnumViewType
        CrystalReportViewer = 0
        PdfViewer
        ExternalPdfViewer
    End Enum

    Private FORM_TYPE As String = FORM_TYPE_ANTEPRIMA_STAMPA


    Private ViewerItem As Item
    Private Actx As ActiveX
    Private Viewer As Object

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String


    Private _Rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private _Titolo As String
    Private _ViewType As EnumViewType
    Private _TotalPages As Integer
    Private _TmpFile As String
    Private _PdfFile As String


    ''' <summary>
    ''' The steps must run in this order: the form must exist before SetForm adds the viewer item,
    ''' and the report fields must be set before ShowPreview reads them. Errors are logged. A
    ''' COMException with ErrorCode -10 is then passed over silently, and any other error is shown
    ''' in a message box.
    ''' </summary>
    Public Sub New(r As CrystalDecisions.CrystalReports.Engine.ReportDocument, titolo As String, viewType As EnumViewType)

        Try

            CreateForm()

            ' Freezing holds back redraws while the item is added and the report is loaded into
            ' it.
            Form.Freeze(True)

            FormUniqueID = Form.UniqueID
            Form.Title = titolo

            SetForm()

            _Rpt = r
            _Titolo = titolo
            _ViewType = viewType

            ShowPreview()

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso
               CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10 Then
                'da ignorare
            Else
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The form is created with no XML layout, so its only content is the viewer item that
    ''' SetControls adds.
    ''' </summary>
    Private Sub CreateForm()

        Dim creationParams As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        creationParams.FormType = FORM_TYPE
        creationParams.UniqueID = Common.AddOn.GenerateFormUID
        Form = sboApp.Forms.AddEx(creationParams)

    End Sub

    ''' <summary>
    ''' The form is maximized before Resize, so the viewer takes the size of the maximized client
    ''' area.
    ''' </summary>
    Public Sub Show()

        If Form IsNot Nothing Then
            Form.State = BoFormStateEnum.fs_Maximized
            Resize()
            Form.Visible = True
        End If

    End Sub

    Private Sub SetForm()

        SetControls()
        AddHandlers()

        Form.Settings.Enabled = False

    End Sub

    ''' <summary>
    ''' The item is added first because Resize sets its size, and the ActiveX wrapper is read only
    ''' after that.
    ''' </summary>
    Private Sub SetControls()

        ViewerItem = Form.Items.Add("Viewer", BoFormItemTypes.it_ACTIVE_X)
        ViewerItem.Left = 0
        ViewerItem.Top = 0

        Resize()

        Actx = ViewerItem.Specific

    End Sub

    ''' <summary>
    ''' Only after-action events of this form are handled. Unload deletes the temporary files once
    ''' the form has gone.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> FormUniqueID Then Exit Sub

        If Not pVal.BeforeAction Then

            Select Case pVal.EventType

                Case BoEventTypes.et_FORM_UNLOAD

                    RemoveHandlers()
                    DeleteTempFiles()

                Case BoEventTypes.et_FORM_RESIZE

                    Resize()

            End Select

        End If

    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

    ''' <summary>
    ''' Paths still Nothing are skipped; only the PDF-viewer path sets them. An IOException, such as
    ''' a file still held open, is swallowed so unloading goes on. Other exceptions are not caught
    ''' here.
    ''' </summary>
    Private Sub DeleteTempFiles()
        For Each f As String In {_TmpFile, _PdfFile}
            If f IsNot Nothing Then
                Try
                    System.IO.File.Delete(f)
                Catch ex As System.IO.IOException
                End Try
            End If
        Next
    End Sub

    Private Sub Resize()

        ViewerItem.Width = Form.ClientWidth
        ViewerItem.Height = Form.ClientHeight

    End Sub

    Private Sub ShowPreview()

        Select Case _ViewType
            Case EnumViewType.CrystalReportViewer
                ShowCrPreview()
            Case EnumViewType.PdfViewer
                ShowPdfpreview()
            Case EnumViewType.ExternalPdfViewer
                ShowExternalPdfpreview()
        End Select

    End Sub

    ''' <summary>
    ''' The ActiveX class is set first, so that Actx.Object is the viewer control that takes the
    ''' report document as its source.
    ''' </summary>
    Private Sub ShowCrPreview()

        Actx.ClassID = "{548C6316-751F-4B34-B8D9-A56FCEE53BC8}"
        CType(Actx.Object, CrystalDecisions.Windows.Forms.CrystalReportViewer).ReportSource = _Rpt
        Actx.Object.ReportSource = _Rpt

    End Sub

    ''' <summary>
    ''' GetTempFileName creates an empty file, and ChangeExtension gives a second path, for example
    ''' tmpA1.tmp becomes tmpA1.pdf. Both paths are kept so that DeleteTempFiles removes both. The
    ''' page count is read from the exported PDF, and the browser control then navigates to it.
    ''' </summary>
    Private Sub ShowPdfpreview()

        Dim file As String = System.IO.Path.GetTempFileName()
        _TmpFile = file
        file = System.IO.Path.ChangeExtension(file, "pdf")
        _PdfFile = file
        _Rpt.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, file)

        _TotalPages = IBCommon.PDF.PdfLib.GetPageCount(file)

        Actx.ClassID = "Shell.Explorer.2"
        Viewer = Actx.Object

        Viewer.Navigate(file)

    End Sub

    ''' <summary>
    ''' The PDF name joins the temp folder, the title, "_" and the temp name with a pdf extension.
    ''' For example, title X with C:\T\tmpA1.tmp gives C:\T\X_tmpA1.pdf. The empty placeholder file
    ''' is deleted right away because the export goes to a different path.
    ''' </summary>
    Private Sub ShowExternalPdfpreview()

        Dim file As String = System.IO.Path.GetTempFileName()
        Dim tmpFile As String = file
        file = System.IO.Path.ChangeExtension(file, "pdf")
        file = System.IO.Path.GetDirectoryName(file) & "\" & _Titolo & "_" & System.IO.Path.GetFileName(file)
        _Rpt.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, file)
        System.IO.File.Delete(tmpFile)

        _TotalPages = IBCommon.PDF.PdfLib.GetPageCount(file)

        System.Diagnostics.Process.Start(file)

    End Sub

    ''' <summary>
    ''' Stays 0 for the Crystal viewer path, where no page count is read.
    ''' </summary>
    Public ReadOnly Property TotalPages As Integer
        Get
            Return _TotalPages
        End Get
    End Property

End Class
