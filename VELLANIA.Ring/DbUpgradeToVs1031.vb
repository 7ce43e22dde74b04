' Adds an N/Y Collegabile flag to OPCH headers, defaulting to N, and creates a plain user table of
' document links. Each link row stores an object type and two numeric ids. IX_0 spans all three
' fields, so the same pair of ids is stored only once per object type.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1031

#Region "Methods"

    Shared Sub Upgrade()

        CreaCollegabileUF()
        CreaDocumentiCollegatiUT()

    End Sub

    Private Shared Sub CreaCollegabileUF()

        Dim oValidValues As Hashtable = New Hashtable
        oValidValues.Add("N", "No")
        oValidValues.Add("Y", "Si")
        DbUtil.AddUserField("OPCH", "BRABENEX_COLLEGABIL", "Collegabile", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

    End Sub

    Private Shared Sub CreaDocumentiCollegatiUT()

        ' The table must exist before its fields and key are added.
        DbUtil.AddUserTable("BRABENEX_DOCLINK", "PRINOFEN: Documenti collegati", SAPbobsCOM.BoUTBTableType.bott_NoObject)

        DbUtil.AddUserField("@BRABENEX_DOCLINK", "ObjType", "Tipo oggetto", SAPbobsCOM.BoFieldTypes.db_Alpha, 20, True)
        DbUtil.AddUserField("@BRABENEX_DOCLINK", "IdOggetto1", "Id oggetto 1", SAPbobsCOM.BoFieldTypes.db_Numeric, 8, True)
        DbUtil.AddUserField("@BRABENEX_DOCLINK", "IdOggetto2", "Id oggetto 2", SAPbobsCOM.BoFieldTypes.db_Numeric, 8, True)

        DbUtil.AddUserKey("BRABENEX_DOCLINK", "IX_0", New String() {"ObjType", "IdOggetto1", "IdOggetto2"})

    End Sub

#End Region

End Class
