' Releases COM wrappers one object at a time or across a list, skipping Nothing and non-COM
' objects, and forces a garbage collection after each object.
Imports System.Runtime.InteropServices

Namespace AppFX.Utils
Public Class ComUtils
	Public Shared Sub Release(ByVal obj As Object)
		If (Not (obj) Is Nothing) AndAlso Marshal.IsComObject(obj) Then Marshal.ReleaseComObject(obj)

		obj = Nothing
		GC.Collect()
	End Sub
	Public Shared Sub Release(ByVal lista As IEnumerable(Of Object))

		If (Not IsNothing(lista)) Then
      For Each ogg In lista
				Release(ogg)
      Next
    End If
	End Sub
End Class
End Namespace
