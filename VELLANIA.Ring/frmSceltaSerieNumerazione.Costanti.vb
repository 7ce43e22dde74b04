Partial Friend Class frmSceltaSerieNumerazione

    ''' <summary>
    ''' OkPremuto: the series ticked when OK was pressed, and the dialog.
    ''' </summary>
    Friend Delegate Sub OkPremutoEventHandler(serieSelezionate As IList(Of Integer), sender As frmSceltaSerieNumerazione)

    ' The items of the form XML (Resources/SceltaSerieNumerazione.srf) and the columns of its grid.
    Private Const UID_cboIndicatoreDiPeriodo As String = "cboIndPer"
    Private Const UID_chkSoloSerieSelezionate As String = "chkSoloSel"
    Private Const UID_grdSerie As String = "grdSerie"
    Private Const UID_txtFocus As String = "txtFocus"
    Private Const UID_cmdSelezionaTutto As String = "cmdSelTutt"
    Private Const UID_cmdDeselezionaTutto As String = "cmdDeselTu"
    Private Const UID_ColSel As String = "Sel"
    Private Const UID_ColIdSerie As String = "IdSerie"
    Private Const UID_ColNomeSerie As String = "NomeSerie"
    Private Const UID_ColIndicatorePeriodo As String = "IndPeriodo"

End Class
