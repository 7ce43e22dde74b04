' Adds two permissions, a Vendite branch under BRABENEX_RING and a child permission for creating
' sales invoices. It then inserts one row into @BRABENEX_RPTFRMTYPE for form type 20249, unless
' that row already exists. The parent is added before the child because the child's ParentID is
' the parent's UID. A failed Add releases its COM object and throws with the DI error code and
' description.
Imports PRINOFEN.Common
''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1023

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaAutorizzazioniSupplementari()
        InserisciRecordAutorizzazioniBP()

    End Sub

    ''' <summary>
    ''' Crea autorizzazioni supplementari.
    ''' </summary>
    Private Shared Sub CreaAutorizzazioniSupplementari()
        Dim oUserTree As SAPbobsCOM.UserPermissionTree = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree), SAPbobsCOM.UserPermissionTree)

        ' With an add-on named Ring, the ID is BRABENEX_RING_VENDITE.
        Dim UID As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper(), "VENDITE")
        oUserTree.PermissionID = UID
        oUserTree.Name = "Vendite"
        oUserTree.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
        oUserTree.ParentID = "BRABENEX_RING"

        If oUserTree.Add <> 0 Then
            AppFX.Utils.ComUtils.Release(oUserTree)
            Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
        End If

        ' The same object is reused: its properties are overwritten and Add is called again for
        ' the child.
        oUserTree.PermissionID = mdlCostantiUtente.UID_MY_AUTOR_CREA_FATTURE_VENDITA
        oUserTree.Name = "Creazione fatture di vendita"
        oUserTree.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
        oUserTree.ParentID = UID

        If oUserTree.Add <> 0 Then
            AppFX.Utils.ComUtils.Release(oUserTree)
            Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
        End If

        AppFX.Utils.ComUtils.Release(oUserTree)
    End Sub

    ''' <summary>
    ''' Inserisce record di autorizzazioni BP.
    ''' </summary>
    Private Shared Sub InserisciRecordAutorizzazioniBP()

        ' The existence check stops reruns from inserting a second row for the same three values.
        If Not DAL.RptFormTypeDM.Esiste("20249", "1", "3") Then
            Dim IDTipoFormattazione As String
            Dim ut As SAPbobsCOM.UserTable

            ' Code and Name both take the table's next free code.
            IDTipoFormattazione = Common.DAL.UserTableDM.GetNextCodice("@BRABENEX_RPTFRMTYPE")
            ut = Company.UserTables.Item("BRABENEX_RPTFRMTYPE")
            ut.Code = IDTipoFormattazione
            ut.Name = IDTipoFormattazione
            ut.UserFields.Fields.Item("U_FormType").Value = "20249"
            ut.UserFields.Fields.Item("U_CardCodeColId").Value = "1"
            ut.UserFields.Fields.Item("U_GridItemUID").Value = "3"
            Dim res As Integer = ut.Add()

            AppFX.Utils.ComUtils.Release(ut)

            If res <> 0 Then
                Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
            End If
        End If

    End Sub

End Class
