''' <summary>
''' What the add-on's menus and screens share on the client once it is connected: the Ring icon their menu entries
''' show, the Ring.png shipped beside the exe (no icon when it is absent).
''' </summary>
Friend Class UIContext

    Private Shared _PathIconaRing As String = ""

    Public Shared ReadOnly Property PathIconaRing As String
        Get
            Return _PathIconaRing
        End Get
    End Property

    Public Shared Sub Initialize()
        Dim percorso = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Ring.png")
        _PathIconaRing = If(IO.File.Exists(percorso), percorso, "")
    End Sub

End Class
