Imports VELLANIA.Common
Imports PRINOFEN.Common
''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1019

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaRing_TransactionNotification()

        CreaAddonsUF()

    End Sub

    ''' <summary>
    ''' Crea SP Ring_TransactionNotification.
    ''' </summary>
    Private Shared Sub CreaRing_TransactionNotification()

        If Not Common.Context.IsHana Then
            ' sys.objects is a SQL Server catalog, so the check runs only outside HANA. The
            ' procedure is created only when no object of that name exists.
            Dim rs As SAPbobsCOM.Recordset = Common.DAL.B1Helper.ExecuteQuery("SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[BRABENEX_SP_Ring_TransactionNotification]')")
            If rs.EoF Then
                AppFX.Utils.ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1019))
            End If
            ' Released whether or not the creation script ran.
            AppFX.Utils.ComUtils.Release(rs)
        End If

    End Sub

    ''' <summary>
    ''' Crea UF addons.
    ''' </summary>
    Private Shared Sub CreaAddonsUF()

        Common.DbUtil.AddUserField("@BRABENEX_ADDONS", "Installazione", "Installazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 100)
        ' Key IX_0 on Nome is added after the new Installazione field.
        Common.DbUtil.AddUserKey("BRABENEX_ADDONS", "IX_0", "Nome")

        ' The add-in's installation value becomes today's date, stored in encrypted form.
        Common.DAL.AddonsDM.UpdateInstallazione(AddonInfo.Name, Common.Servizi.ServiziCrittografia.EncryptDate(Date.Today, "<KEYER_KEY>"))

    End Sub
End Class
