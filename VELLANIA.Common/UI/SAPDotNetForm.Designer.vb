Namespace UI
    Partial Class SAPDotNetForm
        Inherits System.Windows.Forms.UserControl

    End Class
End Namespace
