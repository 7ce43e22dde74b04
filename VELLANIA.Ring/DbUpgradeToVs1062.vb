' Refreshes the plafond and consumption stored procedures from this version's resource scripts,
' with separate scripts for HANA.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1062

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        Aggiorna_SP_DI_RicalcolaConsumo()
    End Sub

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' On HANA three procedures, including AllocaImporto, are dropped and recreated, each drop just
    ''' before its own script. The non-HANA branch runs only the RicalcolaConsumo and
    ''' VerificaPlafond scripts and has no AllocaImporto step. Each query result is released at
    ''' once.
    ''' </summary>
    Private Shared Sub Aggiorna_SP_DI_RicalcolaConsumo()
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_AllocaImporto;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_AllocaImporto_Vs1062_HANA))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_RicalcolaConsumo;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062_HANA))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_VerificaPlafond;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062))
        End If
    End Sub

#End Region

End Class
