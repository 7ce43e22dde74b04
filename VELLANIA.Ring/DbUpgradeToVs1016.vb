' Adds a register-type field (V, A or I) and a Y/N flag to @BRABENEX_REGIVADEF, then appends both
' as find columns of the existing BRABENEX_RegIvaDef UDO. The fields are created first because the
' find columns refer to them by their U_ aliases. If the UDO is not found, it is only released and
' left unchanged.
Imports PRINOFEN.Common
''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1016

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaDefinizioneRegistriIvaUF()

        AggiornaDefinizioneRegistriIvaUDO()

    End Sub

    Private Shared Sub CreaDefinizioneRegistriIvaUF()

        Dim validValues As New Hashtable

        validValues.Add("V", "Vendite")
        validValues.Add("A", "Acquisti")
        validValues.Add("I", "IntraCEE")

        Common.DbUtil.AddUserField("@BRABENEX_REGIVADEF", "Tipo", "Tipo registro", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "")

        validValues = New Hashtable
        validValues.Add("Y", "Si")
        validValues.Add("N", "No")

        Common.DbUtil.AddUserField("@BRABENEX_REGIVADEF", "SoloAcqRegRetr", "Solo acquisizione/reg. retr.", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "")

    End Sub

    Private Shared Sub AggiornaDefinizioneRegistriIvaUDO()

        Dim uDef As SAPbobsCOM.UserObjectsMD

        uDef = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD), SAPbobsCOM.UserObjectsMD)

        If uDef.GetByKey("BRABENEX_RegIvaDef") Then
            ' On a loaded object Add() appends a line and makes it current, so each alias is
            ' written after its Add.
            With uDef.FindColumns
                .Add()
                .ColumnAlias = "U_Tipo"
                .Add()
                .ColumnAlias = "U_SoloAcqRegRetr"
            End With

            ' The result is kept so that uDef is released before any throw.
            Dim ret As Integer = uDef.Update
            AppFX.Utils.ComUtils.Release(uDef)

            If ret <> 0 Then
                Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
            End If
        Else
            AppFX.Utils.ComUtils.Release(uDef)
        End If

    End Sub

End Class
