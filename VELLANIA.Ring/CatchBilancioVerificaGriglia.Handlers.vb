Imports VELLANIA.Common

Partial Public Class CatchBilancioVerificaGriglia

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub AddHandlers()
        ' The delegates are bound to this instance, so after this call the client calls it on each
        ' event raised and keeps it alive until RemoveHandlers runs. A second call doubles the
        ' calls.
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler AddOn.sboApp.MenuEvent, AddressOf SBO_Application_MenuEvent
        AddHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
        AddHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

    ''' <summary>
    ''' Detaches the handlers AddHandlers attached.
    ''' </summary>
    Private Sub RemoveHandlers()
        ' This must list the same events as AddHandlers, since each RemoveHandler detaches only
        ' this instance's delegate for that method. An omitted event stays attached.
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        RemoveHandler AddOn.sboApp.MenuEvent, AddressOf SBO_Application_MenuEvent
        RemoveHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
        RemoveHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

End Class
