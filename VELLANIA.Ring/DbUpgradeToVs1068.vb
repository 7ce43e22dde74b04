' Adds the DataAttivaz date field to @BRABENEX_REGIVADEF and then appends it as a find column of
' the BRABENEX_RegIvaDef UDO; the field comes first because the column names U_DataAttivaz.
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1068

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaDefinizioneRegistriIvaUF()
        AggiornaDefinizioneRegistriIvaUDO()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaDefinizioneRegistriIvaUF()
        Common.DbUtil.AddUserField("@BRABENEX_REGIVADEF", "DataAttivaz", "Data di attivazione", _
                                   SAPbobsCOM.BoFieldTypes.db_Date)
    End Sub

    Private Shared Sub AggiornaDefinizioneRegistriIvaUDO()
        Dim oUdo As SAPbobsCOM.UserObjectsMD
        oUdo = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

        ' A missing UDO is released and skipped without error. Otherwise the object is released
        ' straight after Update, and a non-zero code becomes an ApplicationException with the
        ' company's last error.
        If oUdo.GetByKey("BRABENEX_RegIvaDef") Then
            Dim oCols As SAPbobsCOM.UserObjectMD_FindColumns = oUdo.FindColumns

            oCols.Add()
            oCols.ColumnAlias = "U_" & "DataAttivaz"
            oCols.ColumnDescription = "Data di attivazione"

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
