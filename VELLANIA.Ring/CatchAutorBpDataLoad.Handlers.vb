Imports VELLANIA.Common

Partial Public Class CatchAutorBpDataLoad

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

    ''' <summary>
    ''' Detaches the handlers AddHandlers attached.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

End Class
