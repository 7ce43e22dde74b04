Imports VELLANIA.Common
Imports VELLANIA.Ring.BO

Partial Friend Class frmPagamentiMassiviUscitaCreaFileSepa

    ''' <summary>
    ''' FileSepaGenerato: the dialog and the instalments that went into the SEPA file.
    ''' </summary>
    Friend Delegate Sub FileSepaGeneratoEventHandler(sender As frmPagamentiMassiviUscitaCreaFileSepa, rate As IList(Of DtoPagamentoMassivoUscita))

    ''' <summary>
    ''' The instalments the file is made of, as the constructor received them.
    ''' </summary>
    Private _Rate As IList(Of DtoPagamentoMassivoUscita)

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
