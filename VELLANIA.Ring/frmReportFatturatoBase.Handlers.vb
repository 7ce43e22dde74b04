Imports VELLANIA.Common

Partial Friend Class frmReportFatturatoBase

    ''' <summary>
    ''' Attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub SetEventFilters()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler AddOn.sboApp.MenuEvent, AddressOf SBO_Application_MenuEvent
        AddHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
    End Sub

    ''' <summary>
    ''' Undoes SetEventFilters.
    ''' </summary>
    Private Sub RemoveFilters()
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        RemoveHandler AddOn.sboApp.MenuEvent, AddressOf SBO_Application_MenuEvent
        RemoveHandler AddOn.sboApp.RightClickEvent, AddressOf SBO_Application_RightClickEvent
    End Sub

End Class
