Imports PRINOFEN.Common.AppFX.Utils

''' <summary>
''' Adds two permission-tree entries: an Acquisti group under the root, and beneath it the
''' permission for creating incoming invoices. One UserPermissionTree object is filled and added,
''' then refilled and added again for the child, so the group must exist first. A failed Add throws
''' with the company's last error code and description, and ComUtils.Release runs even then.
''' </summary>
Friend Class DbUpgradeToVs1005

	Public Shared Sub Upgrade()

		CreaAutorizzazioniSupplementari()

	End Sub

	Private Shared Sub CreaAutorizzazioniSupplementari()

		Dim prm As SAPbobsCOM.UserPermissionTree

		prm = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree), SAPbobsCOM.UserPermissionTree)

		' Built from AddonInfo.Name: a name "Ring" gives "BRABENEX_RING_ACQUIST".
		Dim parentId As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "ACQUIST")

		Try
		With prm
			.PermissionID = parentId
			.Name = "Acquisti"
			.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
			' This literal parent matches the root built in version 1002 only while AddonInfo.Name
			' upper-cases to RING.
			.ParentID = "BRABENEX_RING"

			' A nonzero return means the group was not added, so the child entry is never
			' attempted.
			If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
															 " " & Company.GetLastErrorDescription)

			.PermissionID = UID_MY_AUTOR_CREA_FATTURE_ENTRATA
			.Name = "Creazione fatture in entrata"
			.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
			' parentId still holds the Acquisti ID, so the child nests under the group added
			' above.
			.ParentID = parentId

			If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
															 " " & Company.GetLastErrorDescription)

		End With

		Finally
			ComUtils.Release(prm)
		End Try

	End Sub

End Class
