' Helpers for SAP Business One forms. The first pair hides a matrix and shows a centered wait
' label in its place, then restores the matrix. The last helper tells whether a form is showing a
' draft. ShowMatrixWaitLabel and HideMatrixWaitLabel are meant to be called in pairs with the same
' label UID.
Imports VELLANIA.Common
Friend Class ServiziFormSistema

    Friend Shared Sub ShowMatrixWaitLabel(ByVal form As SAPbouiCOM.Form,
                                          ByVal uid_lblWait As String,
                                          ByVal mtxItem As SAPbouiCOM.Item,
                                          ByVal message As String)
        Common.AddOn.StatusBarMsg(message, SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        mtxItem.Visible = False

        Try

            ' Adding an item whose UID already exists on the form throws, for example on a second
            ' show. The Catch then reuses the existing label, and any error there is ignored.
            With form.Items.Add(uid_lblWait, SAPbouiCOM.BoFormItemTypes.it_STATIC)
                .Height = 20
                .Width = 300
                .TextStyle = 1
                ' Uses integer division against the matrix size. Example: a matrix 200 high and
                ' 500 wide gives Top (200-20)\2 = 90 and Left (500-300)\2 = 100.
                .Top = (mtxItem.Height - .Height) \ 2
                .Left = (mtxItem.Width - .Width) \ 2
                .FontSize = 14

                DirectCast(.Specific, SAPbouiCOM.StaticText).Caption = message
            End With

        Catch ex As Exception
            Try
                With form.Items.Item(uid_lblWait)
                    DirectCast(.Specific, SAPbouiCOM.StaticText).Caption = message
                    .Visible = True
                End With
            Catch
            End Try
        End Try


    End Sub

    Friend Shared Sub HideMatrixWaitLabel(ByVal form As SAPbouiCOM.Form,
                                          ByVal uid_lblWait As String,
                                          ByVal uid_Mtx As String)
        ' Both items must exist on the form, because no error is handled here.
        form.Items.Item(uid_Mtx).Visible = True
        form.Items.Item(uid_lblWait).Visible = False
    End Sub

    Public Shared Function IsBozzaCaricata(ByVal formUID As String) As Boolean
        Try
            ' The draft check reads combo item "81", and a selected value of "6" counts as a
            ' loaded draft. Any exception, such as a missing form or no selection, is logged and
            ' the result is False.
            If CType(AddOn.sboApp.Forms.Item(formUID).Items.Item("81").Specific, SAPbouiCOM.ComboBox).Selected.Value = "6" Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            Return False
        End Try

    End Function

End Class
