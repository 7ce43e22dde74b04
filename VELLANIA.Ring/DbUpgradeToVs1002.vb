' Adds the add-on's branch to the user permission tree: a root node, an "Amministrazione" node
' under it, and a "Parametrizzazione" leaf under that, which is bound to the parameters form. One
' UserPermissionTree object is filled and added three times. Properties set for one node stay on
' the object until they are overwritten, and each Add that returns nonzero throws with the
' company's last error. The object is released in Finally.
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1002

	Public Shared Sub Upgrade()

		CreaAutorizzazioniSupplementari()

	End Sub

	Private Shared Sub CreaAutorizzazioniSupplementari()
		' Autorizzazioni specifiche di Ring

		Dim prm As SAPbobsCOM.UserPermissionTree
		Dim parentId As String

		prm = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree),  _
		   SAPbobsCOM.UserPermissionTree)

		' A name "Ring" gives "BRABENEX_RING".
		parentId = String.Format("{0}_{1}", "BRABENEX", AddonInfo.Name.ToUpper)

		Try
		With prm
			' The root sets no ParentID, so the object's default parent applies to this first
			' node.
			.PermissionID = parentId
			.Name = "Ring"
			.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone

			If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
															 " " & Company.GetLastErrorDescription)

			' With the name "Ring" this gives "BRABENEX_RING_AMMINIS". parentId now holds the
			' middle node's id, which the leaf below uses as its parent.
			parentId = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "AMMINIS")
			.PermissionID = parentId
			.Name = "Amministrazione"
			.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
			' The root id is rebuilt here because parentId was already overwritten on the line
			' above.
			.ParentID = String.Format("{0}_{1}", "BRABENEX", AddonInfo.Name.ToUpper)

			If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
															 " " & Company.GetLastErrorDescription)

			.PermissionID = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "PARAMET")
			.Name = "Parametrizzazione"
			.Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
			' parentId is still the AMMINIS id here. Nodes are added parent first, so each
			' ParentID names a node that has already been added.
			.ParentID = parentId
			' Only the leaf is tied to a form type; the two upper nodes group entries in the tree.
			.UserPermissionForms.FormType = FORM_TYPE_PARAMETRIZZAZIONE

			If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
															 " " & Company.GetLastErrorDescription)

		End With

		Finally
			ComUtils.Release(prm)
		End Try

	End Sub

End Class
