' Reads a user's system permission level through the SBObob bridge object and returns the first
' field of the resulting recordset as a BoPermission. The bridge object is released even when the
' query throws.
Imports SAPbobsCOM
Imports PRINOFEN.Common.AppFX.Utils

Namespace Servizi

	Public Class ServiziUsers

		Public Shared Function GetLoggedUserPermission(ByVal userPermissionId As String) As BoPermission
			Return GetUserPermission(AddOn.Company.UserName, userPermissionId)
		End Function
		Public Shared Function GetUserPermission(ByVal userCode As String, ByVal userPermissionId As String) As BoPermission
			Dim ob As SAPbobsCOM.SBObob = AddOn.Company.GetBusinessObject(BoObjectTypes.BoBridge)
			Try
				GetUserPermission = ob.GetSystemPermission(userCode, userPermissionId).Fields.Item(0).Value
			Finally
				Call ComUtils.Release(ob)
			End Try
		End Function

	End Class

End Namespace
