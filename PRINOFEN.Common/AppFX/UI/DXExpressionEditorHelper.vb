' Shows the DevExpress expression editor as a modal dialog for building an expression over the
' columns of T. An attribute type can restrict which columns are offered. The edited expression is
' returned on OK and Nothing otherwise. dialogResultOk is set to True only on OK; on cancel it
' keeps whatever the caller passed.
Imports DevExpress.DataAccess.UI.ExpressionEditor
Imports DevExpress.Data
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.XtraEditors.ExpressionEditor
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraTreeList
Imports PRINOFEN.Common.AppFX.Utils

Namespace AppFX.UI
    Public Class DXExpressionEditorHelper(Of T)

        Public Shared Function ShowExpressionEditor(lookAndFeel As UserLookAndFeel, expressionString As String, attributeTypeColumnsFilter As Type, ByRef dialogResultOk As Boolean) As String
            ' Exposes T's columns to the editor, filtered by the attribute type when one is given.
            Dim exprEdit = New ObjectIDataColumnInfoWrapper(Of T)(expressionString, attributeTypeColumnsFilter)
            Using exprEdidCon = New ExpressionEditorControl
                exprEdidCon.Context = ExpressionEditorHelper.GetExpressionEditorContext(lookAndFeel, exprEdit)
                Using exprEdidView = New ExpressionEditorView(lookAndFeel, exprEdidCon)
                    ' The view's Ok event does not close the dialog by itself; the handler sets
                    ' the result and stops the view.
                    AddHandler exprEdidView.Ok,
                               AddressOf ExpressionEditorViewOkHandler
                    Try
                        exprEdidView.ExpressionString = expressionString
                        If exprEdidView.ShowDialog() = DialogResult.OK Then
                            dialogResultOk = True
                            Return exprEdidView.ExpressionString
                        Else
                            Return Nothing
                        End If
                    Finally
                        ' Removed in Finally so the shared handler stays attached only while this
                        ' dialog is shown, even if ShowDialog throws.
                        RemoveHandler exprEdidView.Ok,
                                AddressOf ExpressionEditorViewOkHandler
                    End Try
                End Using
            End Using
        End Function
        Public Shared Function ShowExpressionEditor(lookAndFeel As UserLookAndFeel, expressionString As String,
                                             ByRef dialogResultOk As Boolean) As String
            ' Passes Nothing as the filter, so all of T's columns are offered.
            Return ShowExpressionEditor(lookAndFeel, expressionString, Nothing, dialogResultOk)
        End Function

        Private Shared Sub ExpressionEditorViewOkHandler(sender As Object, e As EventArgs)
            Dim ev = CType(sender, ExpressionEditorView)
            ' Setting the result before Stop makes ShowDialog return OK to the caller.
            ev.DialogResult = DialogResult.OK
            ev.Stop()
        End Sub

    End Class
End Namespace
