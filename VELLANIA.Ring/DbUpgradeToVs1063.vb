' Extends the VAT settlement data in four steps. It adds the TipoData field to @BRABENEX_LIQIVA,
' lists that field as a find column of the BRABENEX_LiqIva UDO, runs the data step in
' DAL.DbUpgradeToVs1063 and then refreshes the consumption procedure. The field is created before
' the UDO update because the find column added there names U_TipoData.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1063

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaLiquidazioneIvaUF()
        AggiornaLiquidazioneIvaUDO()
        AggiornaDatiLiquidazioneIVA()
        Aggiorna_SP_DI_RicalcolaConsumo()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaLiquidazioneIvaUF()
        Dim ht As New Hashtable

        ht.Add("P", "Data di registrazione")
        ht.Add("V", "Data di allocazione IVA")
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "TipoData", "Tipo data", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, ht, "P")
    End Sub

    ''' <summary>
    ''' If the UDO is missing, it is released and nothing changes. Otherwise the column is appended
    ''' and the object is released right after Update. Only then is a non-zero return code turned
    ''' into an ApplicationException carrying the company's last error code and text.
    ''' </summary>
    Private Shared Sub AggiornaLiquidazioneIvaUDO()
        Dim oUdo As SAPbobsCOM.UserObjectsMD
        oUdo = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

        If oUdo.GetByKey("BRABENEX_LiqIva") Then
            Dim oCols As SAPbobsCOM.UserObjectMD_FindColumns = oUdo.FindColumns

            oCols.Add()
            oCols.ColumnAlias = "U_" & "TipoData"

            Dim lRetCode As Integer = oUdo.Update()
            AppFX.Utils.ComUtils.Release(oUdo)

            If lRetCode <> 0 Then
                Throw New ApplicationException(mdlMain.Company.GetLastErrorCode() & " " & mdlMain.Company.GetLastErrorDescription())
            End If
        Else
            AppFX.Utils.ComUtils.Release(oUdo)
        End If
    End Sub

    Private Shared Sub AggiornaDatiLiquidazioneIVA()
        DAL.DbUpgradeToVs1063.Upgrade()
    End Sub

    Private Shared Sub Aggiorna_SP_DI_RicalcolaConsumo()
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_RicalcolaConsumo;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063))
        End If
    End Sub

#End Region

End Class
