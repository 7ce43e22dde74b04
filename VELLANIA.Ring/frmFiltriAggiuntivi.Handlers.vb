Imports VELLANIA.Common

Partial Public Class frmFiltriAggiuntivi

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

    ''' <summary>
    ''' Detaches the handlers AddHandlers attached.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

End Class
