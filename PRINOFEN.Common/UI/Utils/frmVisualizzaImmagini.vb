' Shows a list of images one per tab page, each in its own viewer control, and passes the viewers'
' print, preview and print-dialog requests on to whoever listens to the form. The constructor only
' stores the list, and the tabs are built on Load. The first image reuses the designer's page and
' viewer, and each later image gets a new page and viewer. Each viewer's three events are wired to
' private handlers that re-raise the form's events with the same arguments, so callers subscribe
' once to the form.
Namespace UI.Utils
Friend Class frmVisualizzaImmagini

    Private _Immagini As IList(Of VisualizzaImmagini.Immagine)

    Public Sub New(immagini As IList(Of VisualizzaImmagini.Immagine))
        InitializeComponent()
        _Immagini = immagini
    End Sub


    Public Event Print As PrintEventHandler
    Public Event PrintDialog As PrintDialogEventHandler
    Public Event Preview As PreviewEventHandler

    ''' <summary>
    ''' Any error while building the tabs is shown with its full exception text in a message box and
    ''' does not propagate out of Load.
    ''' </summary>
    Private Sub frmVisualizzaImmagini_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            CaricaImmagini()
            UscVisualizzaImmagine1.Focus()
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.ToString, "Visualizzatore immagini", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CaricaImmagini()
        ' Layout is suspended while pages are added and resumed in Finally, so the tab control is
        ' restored even if loading an image throws partway through.
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.SuspendLayout()
        Dim visualizzatore As uscVisualizzaImmagine
        Dim xtraTabPage As DevExpress.XtraTab.XtraTabPage
        Try
            For Each Immagine In _Immagini
                ' The test compares by reference with the first item. An empty list never runs the
                ' loop, so the designer page stays as it is.
                If _Immagini.First Is Immagine Then
                    xtraTabPage = XtraTabPage1
                    visualizzatore = Me.UscVisualizzaImmagine1
                Else
                    xtraTabPage = Me.XtraTabControl1.TabPages.Add()
                    visualizzatore = New uscVisualizzaImmagine()
                    xtraTabPage.Controls.Add(visualizzatore)
                    visualizzatore.Dock = DockStyle.Fill
                End If
                visualizzatore.AbilitaStampa = Immagine.AbilitaStampa
                visualizzatore.AbilitaEdit = Immagine.AbilitaEdit
                visualizzatore.AbilitaAlternativo = Immagine.AbilitaAlternativo
                AddHandler visualizzatore.Print, AddressOf PrintHandler
                AddHandler visualizzatore.Preview, AddressOf PreviewHandler
                AddHandler visualizzatore.PrintDialog, AddressOf PrintDialogHandler
                ' A blank or whitespace-only folder selects the two-argument overload. Otherwise
                ' the folder is passed as a third argument.
                If String.IsNullOrWhiteSpace(Immagine.CartellaAlternativo) Then
                    visualizzatore.VisualizzaImmagine(Immagine.FileImmagine, Immagine.Rotazione)
                Else
                    visualizzatore.VisualizzaImmagine(Immagine.FileImmagine, Immagine.Rotazione, Immagine.CartellaAlternativo)
                End If
                ' The tab caption is the file name without folder or extension, so
                ' "C:\img\tav1.png" gives "tav1".
                xtraTabPage.Text = IO.Path.GetFileNameWithoutExtension(Immagine.FileImmagine)
            Next
        Finally
            CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.XtraTabControl1.ResumeLayout(False)
            Me.ResumeLayout(False)
        End Try
    End Sub

    ''' <summary>
    ''' All three handlers match the viewer event signature and forward their arguments unchanged to
    ''' the form's matching event.
    ''' </summary>
    Private Sub PrintHandler(img As Image, file As String, disegnoAlternativo As Boolean)
        RaiseEvent Print(img, file, disegnoAlternativo)
    End Sub

    Private Sub PreviewHandler(img As Image, file As String, disegnoAlternativo As Boolean)
        RaiseEvent Preview(img, file, disegnoAlternativo)
    End Sub

    Private Sub PrintDialogHandler(img As Image, file As String, disegnoAlternativo As Boolean)
        RaiseEvent PrintDialog(img, file, disegnoAlternativo)
    End Sub

    Public Delegate Sub PreviewEventHandler(img As Image, file As String, disegnoAlternativo As Boolean)
    Public Delegate Sub PrintDialogEventHandler(img As Image, file As String, disegnoAlternativo As Boolean)
    Public Delegate Sub PrintEventHandler(img As Image, file As String, disegnoAlternativo As Boolean)

    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        ' The first child of each page built by CaricaImmagini is its viewer, so this moves
        ' keyboard focus to the viewer on the selected tab.
        If e.Page.Controls(0).CanFocus Then
            e.Page.Controls(0).Focus()
        End If
    End Sub

    Private Sub RemoveHandlers()
        For Each xtraTabPage As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
            ' The cast requires every page's first control to be a uscVisualizzaImmagine.
            Dim uscVisualizzaImmagine As uscVisualizzaImmagine = CType(xtraTabPage.Controls(0), uscVisualizzaImmagine)
            RemoveHandler uscVisualizzaImmagine.Print, AddressOf PrintHandler
            RemoveHandler uscVisualizzaImmagine.Preview, AddressOf PreviewHandler
            RemoveHandler uscVisualizzaImmagine.PrintDialog, AddressOf PrintDialogHandler
        Next

    End Sub
End Class
End Namespace
