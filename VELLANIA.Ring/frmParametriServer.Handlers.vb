Imports VELLANIA.Common

Partial Friend Class frmParametriServer

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub SetEventFilters()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

    ''' <summary>
    ''' Undoes SetEventFilters.
    ''' </summary>
    Private Sub RemoveFilters()
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
    End Sub

End Class
