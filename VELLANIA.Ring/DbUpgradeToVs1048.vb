' Prepares storage for declarations of intent: a table of declarations per business partner with
' protocol data, an amount cap and the consumed amount, a business partner code on the per-user
' unlock table, a plafond flag on OVTG, and two stored procedures. Each procedure script comes
' from an embedded resource, and Context.IsHana picks the HANA or the non-HANA variant. Here the
' procedures are created with no prior drop, unlike DbUpgradeToVs1053 and DbUpgradeToVs1054, which
' drop and recreate RicalcolaConsumo on HANA.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1048
  Public Shared Sub Upgrade()
    CreaDichiarazioniIntentoBPUT()
    CreaSblocchiPerUtenteUF()
    CreaCodiciIvaUF()
    CreaStoredProceduresDichiarazioniIntento()
  End Sub

  Private Shared Sub CreaDichiarazioniIntentoBPUT()
    DbUtil.AddUserTable("BRABENEX_DICHINTBP", "PRINOFEN: Dichiarazioni d'intento BP", SAPbobsCOM.BoUTBTableType.bott_NoObject)
    ' The three key fields and the declaration date are created with the extra True argument; the
    ' protocol, amount and note fields are created without it.
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "CodiceBP", "Codice BP", SAPbobsCOM.BoFieldTypes.db_Alpha, 15, True)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "Dich_Numero", "Numero dichiarazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 20, True)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "Dich_Anno", "Anno dichiarazione", SAPbobsCOM.BoFieldTypes.db_Numeric, 4, True)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "Dich_Data", "Data dichiarazione", SAPbobsCOM.BoFieldTypes.db_Date, True)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ADE_Num1ProtRic", "Numero protocollo ricezione 1", SAPbobsCOM.BoFieldTypes.db_Alpha, 17)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ADE_Num2ProtRic", "Numero protocollo ricezione 2", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ADE_DataRicezione", "Data ricezione", SAPbobsCOM.BoFieldTypes.db_Date)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ProtInt_Numero", "Numero protocollo interno", SAPbobsCOM.BoFieldTypes.db_Alpha, 20)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ProtInt_Data", "Data protocollo interno", SAPbobsCOM.BoFieldTypes.db_Date)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "Dati_ImportoFinoA", "Importo fino a concorrenza", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "Annotazioni", "Annotazioni", SAPbobsCOM.BoFieldTypes.db_Alpha, 120)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ImportoConsumato", "Importo consumato", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
    DbUtil.AddUserField("@BRABENEX_DICHINTBP", "ConsumoCalcolato", "Flag consumo calcolato", SAPbobsCOM.BoFieldTypes.db_Numeric, 4)
    ' The key covers partner, declaration number and year, and this call passes True where the
    ' JDT1 keys in DbUpgradeToVs1051 pass False.
    DbUtil.AddUserKey("BRABENEX_DICHINTBP", "IX_0", True, "CodiceBP", "Dich_Numero", "Dich_Anno")
  End Sub

  Private Shared Sub CreaSblocchiPerUtenteUF()
    DbUtil.AddUserField("@BRABENEX_SBLOCUTENTE", "CodiceBpDi", "Codice BP dih. int.", SAPbobsCOM.BoFieldTypes.db_Alpha, 15)
  End Sub

  Private Shared Sub CreaCodiciIvaUF()
    Dim oFieldVals As New Hashtable

    oFieldVals.Add("N", "No")
    oFieldVals.Add("Y", "Si")

    ' Uses the same No/Yes value table and default N as the exclusion flag that DbUpgradeToVs1047
    ' adds to OVTG.
    DbUtil.AddUserField("OVTG", "BRABENEX_PlafondDI", "Plafond dichiarazione intento", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals, "N")
  End Sub

  Private Shared Sub CreaStoredProceduresDichiarazioniIntento()
    If Context.IsHana Then
      ' The object returned by ExecuteQuery goes straight to ComUtils.Release; nothing is read
      ' from it.
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048_HANA))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048))
    End If
  End Sub
End Class
