' Shows one or more images in a modal frmVisualizzaImmagini dialog and re-raises that form's
' Print, PrintDialog and Preview events from this class, so callers subscribe here rather than to
' the form. The two ShowImmagine overloads wrap a single Immagine in a one-element array, while
' ShowImmagini passes the caller's list. Handlers are attached before ShowDialog, so events the
' form raises while open reach this class's subscribers, and Using disposes the form once the
' dialog closes.
Imports System.IO

Namespace UI.Utils
Public Class VisualizzaImmagini

    ''' <summary>
    ''' Per-image settings handed to the form; this class only fills them and never reads them back.
    ''' </summary>
    Public Class Immagine
        Public Property FileImmagine() As String
        Public Property CartellaAlternativo() As String
        Public Property Rotazione() As System.Drawing.RotateFlipType
        Public Property AbilitaStampa() As Boolean
        Public Property AbilitaEdit() As Boolean
        Public Property AbilitaAlternativo() As Boolean
    End Class

    ''' <summary>
    ''' Sets only file, print flag and rotation, so CartellaAlternativo stays Nothing and
    ''' AbilitaEdit and AbilitaAlternativo stay False.
    ''' </summary>
    Public Sub ShowImmagine(FileImmagine As String, abilitaStampa As Boolean, rotazione As System.Drawing.RotateFlipType)
        Dim i As Immagine = New Immagine With {.FileImmagine = FileImmagine, .AbilitaStampa = abilitaStampa, .Rotazione = rotazione}
        Using f As frmVisualizzaImmagini = New frmVisualizzaImmagini(New Immagine() {i})
            AddHandler f.Print, AddressOf PrintHandler
            AddHandler f.Preview, AddressOf PreviewHandler
            AddHandler f.PrintDialog, AddressOf PrintDialogHandler
            ' ShowDialog blocks until the form closes, so forwarded events fire synchronously
            ' inside this call.
            DirectCast(f, System.Windows.Forms.Form).ShowDialog()
            RemoveHandler f.Print, AddressOf PrintHandler
            RemoveHandler f.PrintDialog, AddressOf PrintHandler
            RemoveHandler f.Preview, AddressOf PrintHandler
        End Using
    End Sub

    ''' <summary>
    ''' Fills every Immagine property, unlike the shorter overload.
    ''' </summary>
    Public Sub ShowImmagine(fileImmagine As String, cartellaAlternativo As String, abilitaStampa As Boolean, abilitaEdit As Boolean, abilitaAlternativo As Boolean, rotazione As System.Drawing.RotateFlipType)
        Dim i As Immagine = New Immagine() With {
        .FileImmagine = fileImmagine,
        .CartellaAlternativo = cartellaAlternativo,
        .AbilitaStampa = abilitaStampa,
        .AbilitaEdit = abilitaEdit,
        .AbilitaAlternativo = abilitaAlternativo,
        .Rotazione = rotazione
        }

        Using f As frmVisualizzaImmagini = New frmVisualizzaImmagini(New Immagine() {i})
            AddHandler f.Print, AddressOf PrintHandler
            AddHandler f.Preview, AddressOf PreviewHandler
            AddHandler f.PrintDialog, AddressOf PrintDialogHandler
            DirectCast(f, System.Windows.Forms.Form).ShowDialog()
            RemoveHandler f.Print, AddressOf PrintHandler
            RemoveHandler f.PrintDialog, AddressOf PrintHandler
            RemoveHandler f.Preview, AddressOf PrintHandler
        End Using
    End Sub

    ''' <summary>
    ''' The list is handed directly to the form's constructor.
    ''' </summary>
    Public Sub ShowImmagini(immagini As IList(Of Immagine))
        Using f = New frmVisualizzaImmagini(immagini)
            AddHandler f.Print, AddressOf PrintHandler
            AddHandler f.Preview, AddressOf PreviewHandler
            AddHandler f.PrintDialog, AddressOf PrintDialogHandler
            DirectCast(f, System.Windows.Forms.Form).ShowDialog()
            RemoveHandler f.Print, AddressOf PrintHandler
            RemoveHandler f.PrintDialog, AddressOf PrintHandler
            RemoveHandler f.Preview, AddressOf PrintHandler
        End Using

    End Sub

    ''' <summary>
    ''' Raised only while one of the Show methods has a dialog open; arguments come unchanged from
    ''' the form.
    ''' </summary>
    Public Event Print(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
    Public Event PrintDialog(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
    Public Event Preview(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)

    'ridispacciamento degli eventi
    Private Sub PrintHandler(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
        ' With no subscribers, RaiseEvent does nothing, so a form print request is silently
        ' ignored.
        RaiseEvent Print(img, file, disegnoAlternativo)
    End Sub
    'ridispacciamento degli eventi
    Private Sub PreviewHandler(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
        RaiseEvent Preview(img, file, disegnoAlternativo)
    End Sub
    'ridispacciamento degli eventi
    Private Sub PrintDialogHandler(ByVal img As System.Drawing.Image, ByVal file As String, ByVal disegnoAlternativo As Boolean)
        RaiseEvent PrintDialog(img, file, disegnoAlternativo)
    End Sub
End Class

End Namespace
