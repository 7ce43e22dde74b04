' Applies a numeric edit mask to the editor open in a TreeList cell; nothing happens when no
' editor is active or when it is not a TextEdit.
Imports DevExpress.XtraTreeList

Namespace AppFX.UI
Public Class XtraTreeListUtils

	Public Shared Sub SetNumericMaskToActiveTextEditEditor(tree As TreeList, editMask As String)
    If tree.ActiveEditor IsNot Nothing Then
      Dim textBox As DevExpress.XtraEditors.TextEdit = TryCast(tree.ActiveEditor, DevExpress.XtraEditors.TextEdit)
      If textBox IsNot Nothing Then XtraEditorsUtils.SetNumericMaskToTextEdit(textBox, editMask)
    End If
  End Sub
End Class
End Namespace
