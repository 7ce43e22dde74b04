' Base for report forms that list documents in a matrix. Subclasses supply only the item IDs of
' the matrix and of its DocEntry and object type columns. If the matrix is visible at setup,
' right-clicking the form background adds a context menu entry just before the menu opens and
' removes it afterwards. Choosing the entry runs the EsplodiRighe hook, collects an object type
' and DocEntry pair from each filled row, and opens frmInvioRiepilogoFatturato with them.
' Unloading the form removes its event filters.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common

Partial Friend MustInherit Class frmReportFatturatoBase

    Protected Mtx As SAPbouiCOM.Matrix

    Protected Form As SAPbouiCOM.Form
    Protected FormUniqueID As String

    Private _ListenEvents As Boolean

    ''' <summary>
    ''' These overrides are called from the base constructor, before any subclass constructor body
    ''' runs. They must not rely on subclass instance fields.
    ''' </summary>
    Protected MustOverride ReadOnly Property UID_Matrix As String
    Protected MustOverride ReadOnly Property UID_ColObjType As String
    Protected MustOverride ReadOnly Property UID_ColDocEntry As String

    Protected Sub New(ByVal formUID As String)

        Try

            FormUniqueID = formUID

            Form = AddOn.sboApp.Forms.Item(FormUniqueID)

            Form.Freeze(True)

            SetForm()

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
        End Try

    End Sub

    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()

        SetEventFilters()
        ' Decided once, at construction. If the matrix is hidden then, the right-click and menu
        ' handlers do nothing for the life of the form.
        _ListenEvents = Form.Items.Item(UID_Matrix).Visible

    End Sub

    Private Sub SetControls()

        Mtx = Form.Items.Item(UID_Matrix).Specific

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        'Gestione dell'evento
        If pVal.FormUID = FormUniqueID Then

            If Not pVal.BeforeAction Then

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()

                End Select

            End If

        End If

    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

        If _ListenEvents Then

            If eventInfo.FormUID = FormUniqueID Then

                Try

                    If eventInfo.BeforeAction Then

                        ' An empty ItemUID means the click was not on an item. The entry is
                        ' inserted at position 1 of menu "1280" before the context menu is
                        ' displayed.
                        If eventInfo.ItemUID = "" Then

                            AddOn.sboApp.Menus.Item("1280").SubMenus.Add(UID_MY_MENU_RIEPFATT, "Invia riepilogo fatturato via e-mail", SAPbouiCOM.BoMenuType.mt_STRING, 1)

                        End If

                    Else

                        ' The entry is removed in the after-action pass, so it exists only while
                        ' this form's context menu is shown.
                        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_RIEPFATT) Then

                            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_RIEPFATT)

                        End If

                    End If

                Catch ex As Exception
                    Common.Servizi.ServiziLog.LogException(ex)
                    AddOn.sboApp.MessageBox(ex.ToString())
                End Try

            End If

        End If

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

        If _ListenEvents Then

            ' Menu events are not tied to a form, so Form.Selected limits the action to the active
            ' instance.
            If Form.Selected AndAlso Not pVal.BeforeAction AndAlso pVal.MenuUID = UID_MY_MENU_RIEPFATT Then

                InviaRiepilogoFatturato()

            End If

        End If

    End Sub

    Private Function GetDocs() As List(Of Documento)

        Dim docs As New List(Of Documento)

        With Mtx

            ' Matrix rows are numbered from 1. Rows with an empty DocEntry are skipped, and a
            ' non-numeric DocEntry makes CInt throw, which is reported by InviaRiepilogoFatturato.
            For r As Integer = 1 To .RowCount

                Dim docEntry = CType(Mtx.Columns.Item(UID_ColDocEntry).Cells.Item(r).Specific, SAPbouiCOM.EditText).Value

                If docEntry.Length > 0 Then

                    Dim objType = CType(Mtx.Columns.Item(UID_ColObjType).Cells.Item(r).Specific, SAPbouiCOM.EditText).Value

                    docs.Add(New Documento(objType, CInt(docEntry)))

                End If

            Next

        End With

        Return docs

    End Function

    ''' <summary>
    ''' A hook that runs before the rows are read, so a subclass can change the matrix content
    ''' first. By default it does nothing.
    ''' </summary>
    Protected Overridable Sub EsplodiRighe()

    End Sub

    Private Sub InviaRiepilogoFatturato()

        Try

            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            EsplodiRighe()

            Dim docs As List(Of Documento) = GetDocs()

            If docs.Count > 0 Then

                ' Clears the "in progress" message before the sending form opens.
                AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

                Dim objForm As New frmInvioRiepilogoFatturato(docs)
                objForm.Show()

            Else

                AddOn.StatusBarMsg("Nessun documento presente.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            End If

        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString())
        End Try

    End Sub

End Class
