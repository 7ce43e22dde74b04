' Adds the Concluso field to the leasing contracts table and then exposes it as a find column of
' the BRABENEX_ContrLeasin UDO; the field comes first because the column refers to U_Concluso.
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1064

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaContrattiLeasingUF()
        AggiornaDefinizioneContrattoLeasingUDO()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaContrattiLeasingUF()
        Dim ht As New Hashtable

        ' One-character field with the values N and S, defaulting to N.
        ht.Add("N", "No")
        ht.Add("S", "Si")
        Common.DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "Concluso", "Contratto concluso", _
                                     SAPbobsCOM.BoFieldTypes.db_Alpha, 1, ht, "N")
    End Sub

    Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()
        Dim oUdo As SAPbobsCOM.UserObjectsMD
        oUdo = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

        If oUdo.GetByKey("BRABENEX_ContrLeasin") Then
            Dim oCols As SAPbobsCOM.UserObjectMD_FindColumns = oUdo.FindColumns

            oCols.Add()
            oCols.ColumnAlias = "U_" & "Concluso"
            oCols.ColumnDescription = "Contratto concluso"

            ' The UDO object is released whether or not Update succeeds. A failure is reported
            ' from the company's last error, and a missing UDO is skipped without error.
            Dim lRetCode As Integer = oUdo.Update()
            AppFX.Utils.ComUtils.Release(oUdo)

            If lRetCode <> 0 Then
                Throw New ApplicationException(mdlMain.Company.GetLastErrorCode() & " " & mdlMain.Company.GetLastErrorDescription())
            End If
        Else
            AppFX.Utils.ComUtils.Release(oUdo)
        End If
    End Sub

#End Region

End Class
