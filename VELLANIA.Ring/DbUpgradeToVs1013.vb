''' <summary>
''' Schema step for version 1013, run in the order Upgrade lists. First it adds a table that pairs a
''' numeric user ID with an 8-character account-grouping code, passing BRABENEX_RAGPIANOCON as that
''' field's extra argument. Next it adds a one-character field to the OUSR users table that accepts
''' only N or Y and defaults to N. Last it registers a full-or-none permission node under the
''' administration permission and binds it to a form type. If Add returns nonzero, it throws
''' ApplicationException with the company's last error code and description. The COM permission
''' object is released whether or not Add succeeds.
''' </summary>
Public Class DbUpgradeToVs1013
    Public Shared Sub Upgrade()
        CreaAutorizzazioniRaggrPianoContiPerUtenteUT()
        CreaUtenteUF()
        CreaAutorizzazioniSupplementari()
    End Sub

    Private Shared Sub CreaAutorizzazioniRaggrPianoContiPerUtenteUT()
        Common.DbUtil.AddUserTable("BRABENEX_USRRAGPCON", "PRINOFEN: Autor. rag. p.con. utente", SAPbobsCOM.BoUTBTableType.bott_NoObject)

        Common.DbUtil.AddUserField("@BRABENEX_USRRAGPCON", "IdUtente", "ID utente", SAPbobsCOM.BoFieldTypes.db_Numeric)
        Common.DbUtil.AddUserField("@BRABENEX_USRRAGPCON", "CodRaggConto", "Cod. raggr. piano conti", SAPbobsCOM.BoFieldTypes.db_Alpha, 8, "BRABENEX_RAGPIANOCON")
    End Sub

    Private Shared Sub CreaUtenteUF()
        Dim validValues As New Hashtable

        validValues.Add("N", "No")
        validValues.Add("Y", "Si")
        Common.DbUtil.AddUserField("OUSR", "BRABENEX_ARaggConti", "Abilita restriz. raggr. Co.Ge.", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "N")
    End Sub

    Private Shared Sub CreaAutorizzazioniSupplementari()
        Dim oUPT As SAPbobsCOM.UserPermissionTree
        oUPT = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)

        oUPT.PermissionID = mdlCostantiUtente.UID_MY_AUTOR_PARAM_RAGG_CONTI_UTENTE
        oUPT.Name = "Param. autoriz. raggr. conti per utente"
        oUPT.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
        oUPT.ParentID = mdlCostantiUtente.UID_MY_AUTOR_AMMINISTRAZIONE
        oUPT.UserPermissionForms.FormType = mdlCostantiUtente.FORM_TYPE_PARAM_AUTORIZ_RAGG_CONTI_UTENTE

        Try
            If oUPT.Add() <> 0 Then
                Throw New ApplicationException(mdlMain.Company.GetLastErrorCode & " " & mdlMain.Company.GetLastErrorDescription)
            End If
        Finally
            Global.PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oUPT)
        End Try
    End Sub
End Class
