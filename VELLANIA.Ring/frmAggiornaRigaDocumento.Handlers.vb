Imports VELLANIA.Common

Partial Friend Class frmAggiornaRigaDocumento

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
    End Sub

    ''' <summary>
    ''' Detaches the handlers AddHandlers attached.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        RemoveHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
    End Sub

End Class
