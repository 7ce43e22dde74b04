Imports VELLANIA.Common

Partial Public Class frmElencoBozze

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

    ''' <summary>
    ''' Undoes SetEventFilters (the filter stays while another form of the type is open).
    ''' </summary>
    Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

End Class
