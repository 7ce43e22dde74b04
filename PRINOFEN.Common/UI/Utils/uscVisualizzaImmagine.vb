' Shows an image file in a GdPicture viewer inside a DevExpress user control, with toolbar
' commands to rotate, zoom, page, print, edit the file in an external program and switch to an
' alternative copy of the drawing. VisualizzaImmagine must be called first: it registers the
' library key, loads the viewer settings, loads the image and records the path and rotation that
' later reloads reuse. The three-argument overload also derives the alternative path that Switch
' and GetPathDisegnoCorrente rely on. Print, print-dialog and preview requests are not carried out
' here; they are raised as events with a bitmap, the current path and whether the alternative is
' shown. ImageID tracks the image held by the viewer; it is released before each reload and when
' the handle is destroyed.
Imports GdPicture14

Namespace UI.Utils
Public Class uscVisualizzaImmagine
    Inherits DevExpress.XtraEditors.XtraUserControl

#Region " Parametri "

    ''' <summary>
    ''' Reloaded on each VisualizzaImmagine call and after the settings dialog closes; EditaDisegno
    ''' reads the external editor path from it.
    ''' </summary>
    Private Parametri As PRINOFEN.Common.Core.ParametriVisualizzatoreImmagini

#End Region 'Parametri

#Region " Variabili membro "

    ''' <summary>
    ''' Identifier of the GdPicture image currently displayed; zero means none is held, and
    ''' RilasciaImmagineCorrente then skips the release.
    ''' </summary>
    Private ImageID As Int32 = 0

    ''' <summary>
    ''' Rotation and path from the last VisualizzaImmagine call, reused when the image is reloaded
    ''' after editing or switching.
    ''' </summary>
    Private _Rotazione As RotateFlipType

    Private _FileImmagine As String = String.Empty

#End Region 'Variabili membro

#Region " Gestione disegni multipli (alternativi) "

    ''' <summary>
    ''' Derived from _FileImmagine; stays empty unless the three-argument overload was used.
    ''' </summary>
    Private PathDisegnoAlternativo As String = String.Empty
    ''' <summary>
    ''' True while the alternative copy is shown; GetPathDisegnoCorrente uses it to pick the path.
    ''' </summary>
    Private DisegnoCorrenteAlternativo As Boolean = False

#End Region

#Region " Constructors "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region 'Constructors

#Region " Events "

    ''' <summary>
    ''' Handlers receive a bitmap rebuilt from the file on disk, so neither the initial rotation nor
    ''' rotations made with the viewer buttons are in it.
    ''' </summary>
    Public Event Print(ByVal img As Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
    Public Event PrintDialog(ByVal img As Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
    Public Event Preview(ByVal img As Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)

#End Region 'Events

#Region " Properties "

    ''' <summary>
    ''' The setter also toggles the preview button, but the getter reads only the print button.
    ''' </summary>
    Public Property AbilitaStampa As Boolean
        Get
            Return Me.bbiStampa.Enabled
        End Get
        Set(value As Boolean)
            Me.bbiStampa.Enabled = value
            Me.bbiAnteprima1.Enabled = value
        End Set
    End Property

    Public Property AbilitaEdit As Boolean
        Get
            Return Me.bbiEdit.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        End Get
        Set(value As Boolean)
            If value Then
                Me.bbiEdit.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Else
                Me.bbiEdit.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If

        End Set
    End Property

    Public Property AbilitaAlternativo As Boolean
        Get
            Return Me.bbiSwitch.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        End Get
        Set(value As Boolean)
            If value Then
                Me.bbiSwitch.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Else
                Me.bbiSwitch.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If

        End Set
    End Property

#End Region 'Properties

#Region " Methods "

    Public Sub VisualizzaImmagine(ByVal fileImmagine As String,
                                  ByVal rotazione As System.Drawing.RotateFlipType)

        Me.InizializzaGdPicture()

        Me.CaricaParametri()

        Me.CaricaImmagine(fileImmagine, rotazione)

        ' Stored after loading, so if CaricaImmagine throws these keep the previous file's values.
        _FileImmagine = fileImmagine
        _Rotazione = rotazione

    End Sub

    Public Sub VisualizzaImmagine(ByVal fileImmagine As String,
                                  ByVal rotazione As System.Drawing.RotateFlipType,
                                  ByVal cartellaAlternativo As String)

        ' Runs first so _FileImmagine already holds the new file when the alternative path is
        ' derived from it.
        Me.VisualizzaImmagine(fileImmagine, rotazione)

        Me.ImpostaPathAlternativo(cartellaAlternativo)

    End Sub

    Private Sub InizializzaGdPicture()
        ' A Static local in an instance method is kept per control instance, so registration
        ' happens on each instance's first display.
        Static begin As Boolean = False
        If Not begin Then

            PRINOFEN.Common.AppFX.Imaging.GgPictureHelper.RegisterKey()
            begin = True
        End If
    End Sub

    Private Sub CaricaParametri()
        Me.Parametri = PRINOFEN.Common.Servizi.ServiziParametriVisualizzatoreImmagini.Carica()
    End Sub

    Private Sub ImpostaPathAlternativo(ByVal cartellaAlternativo As String)
        Me.PathDisegnoAlternativo = PRINOFEN.Common.Servizi.ServiziVisualizzatoreImmagini.GetPathDisegnoAlternativo(_FileImmagine, cartellaAlternativo)
    End Sub

    Private Sub CaricaImmagine(path As String, rotation As RotateFlipType)

        ' The previous image is released first, so reloading after an edit or a switch does not
        ' keep the old one held.
        Me.RilasciaImmagineCorrente()

        Dim img As New GdPicture14.GdPictureImaging
        Dim fileInfo As New System.IO.FileInfo(path)

        ' The extension is compared without its dot and in upper case, e.g. "scan.tif" gives "TIF"
        ' and takes the multipage loader that PageUp/PageDown navigate; any other extension loads
        ' as a single image.
        If fileInfo.Extension.TrimStart("."c).ToUpper = "TIF" Or fileInfo.Extension.TrimStart("."c).ToUpper = "TIFF" Then
            Me.ImageID = img.TiffCreateMultiPageFromFile(path)
        Else
            Me.ImageID = img.CreateGdPictureImageFromFile(path)
        End If

        ' The rotation is applied to the image itself before display, so the viewer shows it
        ' already turned.
        img.Rotate(Me.ImageID, rotation)

        Me.GdViewer1.DisplayFromGdPictureImage(Me.ImageID)

    End Sub

    Private Sub RilasciaImmagineCorrente()

        If Me.ImageID <> 0 Then
            Me.GdViewer1.ReleaseGdPictureImage(Me.ImageID)

            Me.ImageID = 0
        End If

    End Sub

    Private ReadOnly Property GetPathDisegnoCorrente() As String
        Get
            Dim path As String
            If Me.DisegnoCorrenteAlternativo Then
                path = Me.PathDisegnoAlternativo
            Else
                path = _FileImmagine
            End If
            Return path
        End Get
    End Property

#End Region 'Methods

#Region " Events handlers "

    Private Sub bbiSX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bbiSX.ItemClick

        ' Rotates only the viewer's display; _Rotazione is unchanged, so a reload after editing or
        ' switching returns to the original rotation.
        Me.GdViewer1.Rotate(Drawing.RotateFlipType.Rotate270FlipNone)
        Me.GdViewer1.Focus()

    End Sub

    Private Sub bbiDX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bbiDX.ItemClick

        Me.GdViewer1.Rotate(Drawing.RotateFlipType.Rotate90FlipNone)
        Me.GdViewer1.Focus()

    End Sub

    Private Sub bbiStampa_Click_1(sender As Object, e As EventArgs) Handles bbiStampa.ItemClick
        Me.Stampa()

    End Sub

    Private Sub bbiPopUpStampa_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPopUpStampa.ItemClick
        Me.StampaDialog()

    End Sub

    Private Sub bbiAnteprima_Click(sender As Object, e As EventArgs) Handles bbiAnteprima1.ItemClick
        Me.Anteprima()

    End Sub

    Private Sub StampaDialog()

        Dim img As New GdPictureImaging

        ' Loads the current file afresh rather than reusing ImageID, so the bitmap reflects what
        ' is on disk.
        Dim imgID = img.CreateGdPictureImageFromFile(Me.GetPathDisegnoCorrente)
        Dim bmp = img.GetBitmapFromGdPictureImage(imgID)

        RaiseEvent PrintDialog(bmp, Me.GetPathDisegnoCorrente, Me.DisegnoCorrenteAlternativo)

    End Sub

    Private Sub Stampa()

        Dim img As New GdPictureImaging

        Dim imgID = img.CreateGdPictureImageFromFile(Me.GetPathDisegnoCorrente)
        Dim bmp = img.GetBitmapFromGdPictureImage(imgID)

        RaiseEvent Print(bmp, Me.GetPathDisegnoCorrente, Me.DisegnoCorrenteAlternativo)
        ' Event handlers run synchronously, so the host form closes only after they have returned.
        Me.ParentForm.Close()

    End Sub

    Private Sub Anteprima()

        Dim img As New GdPictureImaging

        Dim imgID = img.CreateGdPictureImageFromFile(Me.GetPathDisegnoCorrente)
        Dim bmp = img.GetBitmapFromGdPictureImage(imgID)

        RaiseEvent Preview(bmp, Me.GetPathDisegnoCorrente, Me.DisegnoCorrenteAlternativo)

    End Sub

    Private Sub bbiFit_Click(ByVal sender As Object,
                             ByVal e As System.EventArgs) Handles bbiFit.ItemClick

        Me.GdViewer1.SetZoomFitViewer()

    End Sub

    Private Sub bbi100_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bbiZoom100.ItemClick

        Me.GdViewer1.SetZoom100()

    End Sub

    Private Sub bbiEsc_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiEsc.ItemClick

        Me.Esci()

    End Sub

    ''' <summary>
    ''' Fires only while the viewer has focus, which the rotation handlers give back to it.
    ''' </summary>
    Private Sub GdViewer1_KeyUp(sender As Object, e As KeyEventArgs) Handles GdViewer1.KeyUp

        Select Case e.KeyCode
            Case Keys.Escape
                Me.Esci()
            Case Keys.PageDown
                Me.GdViewer1.DisplayNextPage()
            Case Keys.PageUp
                Me.GdViewer1.DisplayPreviousPage()
            Case Keys.P
                If e.Control Then
                    ' Ctrl+P prints straight from the viewer instead of raising the Print event.
                    Me.StampaSemplice()
                End If
        End Select

    End Sub

    Private Sub Esci()
        Me.ParentForm.Close()
    End Sub


    Private Sub EditaDisegno()

        If Not String.IsNullOrWhiteSpace(Me.Parametri.PercorsoEditorEsterno) AndAlso System.IO.File.Exists(Me.Parametri.PercorsoEditorEsterno) Then

            ' The document is closed and the image released so the viewer no longer holds the
            ' image while the editor works on the file.
            Me.GdViewer1.CloseDocument()
            Me.RilasciaImmagineCorrente()

            ' Quoting keeps a path with spaces as one argument; WaitForExit blocks the UI until
            ' the editor closes, then the file is reloaded with the stored rotation.
            System.Diagnostics.Process.Start(Me.Parametri.PercorsoEditorEsterno, """" & Me.GetPathDisegnoCorrente & """").WaitForExit()

            Me.CaricaImmagine(Me.GetPathDisegnoCorrente, _Rotazione)
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("Editor esterno non impostato o percorso non trovato.", My.Application.Info.Description, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub bbiEdit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiEdit.ItemClick

        Me.EditaDisegno()

    End Sub

    Private Sub bbiSwitch_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSwitch.ItemClick

        Me.Switch()

    End Sub

    Private Sub Switch()

        ' Only when moving from the original to an alternative that does not exist yet: the user
        ' is asked, and on Yes the original is copied to create it.
        If Not Me.DisegnoCorrenteAlternativo AndAlso Not System.IO.File.Exists(Me.PathDisegnoAlternativo) Then

            Dim risposta = Windows.Forms.MessageBox.Show("Disegno alternativo non creato, si desidera crearlo?", "Crea alternativo", MessageBoxButtons.YesNo)

            If risposta <> DialogResult.Yes Then
                Exit Sub
            End If

            ' The folder is the text before the last backslash, e.g. C:\A\B\x.tif gives C:\A\B;
            ' CreateDirectory does nothing if it already exists.
            System.IO.Directory.CreateDirectory(Me.PathDisegnoAlternativo.Substring(0, Me.PathDisegnoAlternativo.LastIndexOf("\")))

            System.IO.File.Copy(_FileImmagine, Me.PathDisegnoAlternativo)

        End If

        Me.DisegnoCorrenteAlternativo = Not Me.DisegnoCorrenteAlternativo

        Me.CaricaImmagine(Me.GetPathDisegnoCorrente, _Rotazione)

        ' Image index 1 and a dark red background mark the alternative; index 0 and black mark the
        ' original.
        If Me.DisegnoCorrenteAlternativo Then
            Me.bbiSwitch.ImageIndex = 1
            Me.GdViewer1.BackColor = Color.DarkRed

        Else
            Me.bbiSwitch.ImageIndex = 0
            Me.GdViewer1.BackColor = Color.Black

        End If

    End Sub

    Private Sub bsiImpostazioni_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bsiImpostazioni.ItemClick

        ' Settings are reloaded after the modal dialog closes, so a changed editor path applies to
        ' the next edit.
        Dim frm As New frmImpostazioniVisualizzaImmagini()
        frm.ShowDialog()
        Me.CaricaParametri()

    End Sub

    ''' <summary>
    ''' Sets the viewer's print options, then opens GdPicture's print dialog owned by this control;
    ''' public, so the host can also call it.
    ''' </summary>
    Public Sub StampaSemplice()
        Me.GdViewer1.PrintSetColorMode(CType(2, PrinterColorMode))
        Me.GdViewer1.PrintSetDocumentName("Stampa disegno")
        Me.GdViewer1.PrintSetShowPrintingProgress(True)
        Me.GdViewer1.PrintSetStdPaperSize(9)
        Me.GdViewer1.PrintSetAutoRotation(True)
        Me.GdViewer1.PrintDialog(Me, CType(1, GdPicture14.PrintSizeOption))

    End Sub

    ''' <summary>
    ''' Cleanup when the handle goes away; any exception is swallowed so teardown does not propagate
    ''' errors.
    ''' </summary>
    Private Sub uscVisualizzaImmagine_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Try
            If Me.GdViewer1 IsNot Nothing Then
                Me.GdViewer1.CloseDocument()
            End If
            Me.RilasciaImmagineCorrente()
        Catch ex As Exception

        End Try

    End Sub

#End Region 'Events handlers

End Class
End Namespace
