' Adds columns to the JDT1 system table that link each row, for accruals and deferrals, to an
' origin object by type, id and line, and to a master object by type and id. It also adds two keys
' that cover exactly those two column groups, each created with False as its third argument.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1051
  Public Shared Sub Upgrade()
    CreaPrimaNotaOggettiOrigineRateiRiscontiUF()
  End Sub

  Private Shared Sub CreaPrimaNotaOggettiOrigineRateiRiscontiUF()
    DbUtil.AddUserField("JDT1", "RING_RR_Orig_ObjTy", "Ratei/risconti: tipo oggetto origine", SAPbobsCOM.BoFieldTypes.db_Alpha, 20)
    DbUtil.AddUserField("JDT1", "RING_RR_Orig_ObjId", "Ratei/risconti: id oggetto origine", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
    DbUtil.AddUserField("JDT1", "RING_RR_Orig_ObjLi", "Ratei/risconti: linea oggetto origine", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
    DbUtil.AddUserField("JDT1", "RING_RR_Mast_ObjTy", "Ratei/risconti: tipo oggetto master", SAPbobsCOM.BoFieldTypes.db_Alpha, 20)
    DbUtil.AddUserField("JDT1", "RING_RR_Mast_ObjId", "Ratei/risconti: id oggetto master", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
    DbUtil.AddUserKey("JDT1", "RING_IX_0", False, "RING_RR_Orig_ObjTy", "RING_RR_Orig_ObjId", "RING_RR_Orig_ObjLi")
    DbUtil.AddUserKey("JDT1", "RING_IX_1", False, "RING_RR_Mast_ObjTy", "RING_RR_Mast_ObjId")
  End Sub
End Class
