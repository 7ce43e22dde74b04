' Extends the mass payment batch table with blocked, closed, payment type and creation date
' fields, hands a data step to DAL.DbUpgradeToVs1055, and adds three permission nodes. The data
' step runs after the fields are created, so any use it makes of the new columns finds them in
' place. The permission nodes form a small tree: a "Banche e pagamenti" node under BRABENEX_RING,
' with the two other nodes under it.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1055
  Public Shared Sub Upgrade()
    CreaDistintaPagamentoMassivoUF()
    AggiornaDatiDistintaPagamentoMassivo()
    CreaAutorizzazioniSupplementari()
  End Sub

  Private Shared Sub CreaDistintaPagamentoMassivoUF()
    Dim oFieldVals As Hashtable
    Dim oFieldVals2 As Hashtable

    oFieldVals = New Hashtable
    ' One No/Yes value table serves both Bloccata and Chiusa, and each defaults to N.
    oFieldVals.Add("N", "No")
    oFieldVals.Add("Y", "Si")
    DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "Bloccata", "Bloccata", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals, "N")
    DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "Chiusa", "Chiusa", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals, "N")

    oFieldVals2 = New Hashtable
    ' TipoPag has its own value table, with U for outgoing and E for incoming payments.
    oFieldVals2.Add("U", "Pagamenti in uscita")
    oFieldVals2.Add("E", "Pagamenti in entrata")
    DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "TipoPag", "Tipo pagamento", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals2, "")
    DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "DataCreazione", "Data creazione", SAPbobsCOM.BoFieldTypes.db_Date)
  End Sub

  Private Shared Sub AggiornaDatiDistintaPagamentoMassivo()
    DAL.DbUpgradeToVs1055.Upgrade()
  End Sub

  Private Shared Sub CreaAutorizzazioniSupplementari()
    Dim oUserPermTree As SAPbobsCOM.UserPermissionTree
    Dim lRetCode As Integer

    ' The parent node is added first because both later nodes name it as their ParentID.
    oUserPermTree = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
    oUserPermTree.PermissionID = UID_MY_AUTOR_BANCHE_PAGAMENTI
    oUserPermTree.Name = "Banche e pagamenti"
    oUserPermTree.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
    oUserPermTree.ParentID = "BRABENEX_RING"
    ' Add returns 0 on success. Any nonzero code throws.
    lRetCode = oUserPermTree.Add
    ' The object is released before the check, which loses nothing because the error is read from
    ' Company. If this Add fails, the later nodes are never tried, and a failure on a later node
    ' leaves the earlier nodes in place.
    ComUtils.Release(oUserPermTree)
    If lRetCode <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)

    ' A new object is fetched for each node, because the previous one was released after its Add.
    oUserPermTree = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
    oUserPermTree.PermissionID = UID_MY_AUTOR_PAGAMENTI_MASSIVI_USCITA
    oUserPermTree.Name = "Pagamenti massivi in uscita"
    oUserPermTree.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
    oUserPermTree.ParentID = UID_MY_AUTOR_BANCHE_PAGAMENTI
    ' Only this node is tied to a form type, the outgoing mass payment form; the registration node
    ' below has no form.
    oUserPermTree.UserPermissionForms.FormType = FORM_TYPE_PAGAMENTI_MASSIVI_USCITA
    lRetCode = oUserPermTree.Add
    ComUtils.Release(oUserPermTree)
    If lRetCode <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)

    oUserPermTree = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
    oUserPermTree.PermissionID = UID_MY_AUTOR_PAGAMENTI_MASSIVI_USCITA_REGISTRAZIONE
    oUserPermTree.Name = "Registrazione pagamenti massivi in uscita"
    oUserPermTree.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
    oUserPermTree.ParentID = UID_MY_AUTOR_BANCHE_PAGAMENTI
    lRetCode = oUserPermTree.Add
    ComUtils.Release(oUserPermTree)
    If lRetCode <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
  End Sub
End Class
