Imports VELLANIA.Common

Partial Public Class frmElencoDocumentiLeasing

    ''' <summary>
    ''' Lets the events of this form's type through the client's filters and attaches this instance's SBO_Application_* handlers to the client's events (AddOn.sboApp).
    ''' </summary>
    Private Sub SetEventFilters()
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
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
