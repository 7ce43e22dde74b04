''' <summary>
''' Holds the names shared by the upgrade steps. RING_QUERY_CATEGORY_DESC is a Shared field rather
''' than a Const because it reads AddonInfo.Name at run time; version 1004 uses it to create the
''' query category, and versions 1006 and 1008 use it to find that category again.
''' </summary>
Friend Class DbUpgraderConst
#Region "Costanti"
    ' Costanti per le query
    Friend Shared RING_QUERY_CATEGORY_DESC As String = AddonInfo.Name

    Friend Const UQ_DescIvaDocServizio As String = "Descrizione IVA doc servizio"
    Friend Const UQ_DescIvaDocArticolo As String = "Descrizione IVA doc articolo"
    Friend Const UQ_DescContoDocServizio As String = "Descrizione conto doc servizio"

    Friend Const UQ_ConaiFattAcq As String = "CONAI fattura acquisto FS"
    Friend Const UQ_ConaiNotaCreditoAcq As String = "CONAI nota credito acquisto FS"

    Friend Const UQ_BloccoPagamentiFatturaEntrata As String = "Blocco pagamenti fattura in entrata"

    Friend Const UQ_AlertPlafond As String = "Alert plafond"

#End Region


End Class
