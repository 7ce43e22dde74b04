Imports System.Windows.Forms
Imports VELLANIA.Common.SBOPlugins.Enumerations

Namespace SBOPlugins.Enumerations

    ''' <summary>
    ''' The kind of file GetFileName asks for: fdOpen and OpenDialog a file to open; Save, SaveAs and SaveFile a file to write.
    ''' </summary>
    Public Enum eFileDialog
        fdOpen
        OpenDialog
        Save
        SaveAs
        SaveFile
    End Enum

End Namespace

''' <summary>
''' The file dialog of the add-on, which runs with no window of its own: the dialog is shown on a single-threaded
''' apartment thread (the caller's, or one of its own) and FileName is the file chosen, "" when the user cancels.
''' </summary>
Public Class GetFileName
    Implements IDisposable

    Private ReadOnly _dialog As FileDialog

    ''' <summary>
    ''' A dialog of that kind; without one (as 004's report settings ask for a report to open), a file to open.
    ''' </summary>
    Public Sub New(Optional tipo As eFileDialog = eFileDialog.fdOpen)
        If tipo = eFileDialog.fdOpen OrElse tipo = eFileDialog.OpenDialog Then
            _dialog = New OpenFileDialog()
        Else
            _dialog = New SaveFileDialog()
        End If
    End Sub

    Public Property Title As String
        Get
            Return _dialog.Title
        End Get
        Set(value As String)
            _dialog.Title = value
        End Set
    End Property

    Public Property Filter As String
        Get
            Return _dialog.Filter
        End Get
        Set(value As String)
            _dialog.Filter = value
        End Set
    End Property

    Public Property DefaultExt As String
        Get
            Return _dialog.DefaultExt
        End Get
        Set(value As String)
            _dialog.DefaultExt = value
        End Set
    End Property

    Public Property AddExtension As Boolean
        Get
            Return _dialog.AddExtension
        End Get
        Set(value As Boolean)
            _dialog.AddExtension = value
        End Set
    End Property

    ''' <summary>
    ''' Whether writing over an existing file is asked first (a dialog to open a file has no such question).
    ''' </summary>
    Public Property OverwritePrompt As Boolean
        Get
            Return TypeOf _dialog Is SaveFileDialog AndAlso DirectCast(_dialog, SaveFileDialog).OverwritePrompt
        End Get
        Set(value As Boolean)
            If TypeOf _dialog Is SaveFileDialog Then DirectCast(_dialog, SaveFileDialog).OverwritePrompt = value
        End Set
    End Property

    Public Property InitialDirectory As String
        Get
            Return _dialog.InitialDirectory
        End Get
        Set(value As String)
            _dialog.InitialDirectory = value
        End Set
    End Property

    ''' <summary>
    ''' The file proposed before the dialog is shown, the file chosen after it ("" when cancelled).
    ''' </summary>
    Public Property FileName As String

    ''' <summary>
    ''' Shows the dialog and waits for the user.
    ''' </summary>
    Public Function ShowDialog() As DialogResult
        Dim risultato As DialogResult = DialogResult.Cancel
        Dim mostra = Sub()
                         _dialog.FileName = If(FileName, "")
                         risultato = _dialog.ShowDialog()
                         FileName = If(risultato = DialogResult.OK, _dialog.FileName, "")
                     End Sub
        If Threading.Thread.CurrentThread.GetApartmentState() = Threading.ApartmentState.STA Then
            mostra()
        Else
            Dim t As New Threading.Thread(mostra)
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
            t.Join()
        End If
        Return risultato
    End Function

    ''' <summary>
    ''' ShowDialog as a thread's start (the callers that run it on their own thread).
    ''' </summary>
    Public Sub GetFileName()
        ShowDialog()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialog.Dispose()
    End Sub

End Class
