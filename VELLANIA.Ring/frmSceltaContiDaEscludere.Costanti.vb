Partial Friend Class frmSceltaContiDaEscludere

    ''' <summary>
    ''' OkPremuto: the accounts chosen when OK was pressed, and the dialog.
    ''' </summary>
    Friend Delegate Sub OkPremutoEventHandler(contiSelezionati As IList(Of String), sender As frmSceltaContiDaEscludere)

    ' The items of the form XML (Resources/SceltaContiDaEscludere.srf) and the columns of its grid.
    Private Const UID_grdConti As String = "grdConti"
    Private Const UID_cmdAggiungiConti As String = "cmdAggiung"
    Private Const UID_cmdCancellaTutto As String = "cmdCancTut"
    Private Const UID_ColCodiceConto As String = "AcctCode"
    Private Const UID_ColNomeConto As String = "AcctName"

End Class
