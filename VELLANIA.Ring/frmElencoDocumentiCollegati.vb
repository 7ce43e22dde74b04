' Shows the documents linked to an owner document and lets the user pick links to remove. A
' right-click on a grid row records that row and enables menu "1293". Choosing that menu queues a
' BO.DocumentoCollegato made from the owner's type and id plus the clicked row's document entry.
' Pressing OK in update mode removes every queued link through ServiziDocumentoCollegato. The
' right-click must come before the menu click, because the menu handler reads the row the
' right-click stored.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Public Class frmElencoDocumentiCollegati

    Inherits frmElencoDocumenti


    ''' <summary>
    ''' Grid row from the last right-click on a data row, read by OnMenuClick, so it only has
    ''' meaning after such a click.
    ''' </summary>
    Private RowClicked As Integer

    'L'ID del documento da eliminare
    Private ListaIDaEliminare As New List(Of BO.DocumentoCollegato)


    '-----------------------------------------------

    Private _OwnerObjType As String
    ''' <summary>
    ''' Owner document whose links are listed; each queued link copies these values into ObjectType
    ''' and IdOggetto1.
    ''' </summary>
    Private _OwnerDocId As Integer


    Public Sub New(ByVal ownerObjType As String, ByVal ownerDocId As Integer, ByVal docs As IList(Of BO.Documento))
        MyBase.New("Documenti collegati", docs)

        _OwnerObjType = ownerObjType
        _OwnerDocId = ownerDocId

    End Sub


    ''' <summary>
    ''' Only the before-action phase over a real grid row (Row -1 excluded) enables "1293" and makes
    ''' that row the only selection; any other right-click disables the menu, so it is offered just
    ''' for grid rows.
    ''' </summary>
    Protected Overrides Sub OnRightClick(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo)

        Try

            'CREO IL POPUP MENU PER LA GESTIONE DEL DOCUMENTO A FV
            If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdDoc AndAlso eventInfo.Row <> -1 Then
                RowClicked = eventInfo.Row
                Form.EnableMenu("1293", True)
                grdDoc.Rows.SelectedRows.Clear()
                grdDoc.Rows.SelectedRows.Add(eventInfo.Row)

            Else
                Form.EnableMenu("1293", False)
            End If

        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString, , "Ok")
        End Try

    End Sub

    Protected Overrides Sub OnMenuClick(ByRef pVal As SAPbouiCOM.MenuEvent)

        Try
            If Not pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case "1293"
                        Dim docColl As New BO.DocumentoCollegato
                        docColl.ObjectType = _OwnerObjType
                        docColl.IdOggetto1 = _OwnerDocId
                        ' GetDataTableRowIndex turns the clicked grid row into its DataTable row
                        ' before the document entry is read, because the two indexes can differ.
                        docColl.IdOggetto2 = CInt(grdDoc.DataTable.GetValue(UID_ColDocEntry, grdDoc.GetDataTableRowIndex(RowClicked)))
                        ListaIDaEliminare.Add(docColl)
                End Select

            End If

        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString, , "Ok")
        End Try

    End Sub

    Private Function ControllaDati() As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Only update mode saves; other form modes do nothing. On failure the grid is refilled from
    ''' _Docs, so rows the user had removed come back on screen.
    ''' </summary>
    Protected Overrides Sub Manage_cmdOK_Click()

        Select Case Form.Mode
            Case SAPbouiCOM.BoFormMode.fm_UPDATE_MODE
                'MODALITA AGGIORNA
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                If ControllaDati() Then
                    Try
                        Salva()

                    Catch ex As Exception
                        AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                        ServiziLog.LogException(ex)
                        AddOn.sboApp.MessageBox(ex.ToString, , "Ok")
                        SetData(_Docs)
                    End Try

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Links are removed in list order; if one throws, the rest are skipped and the exception
    ''' reaches Manage_cmdOK_Click.
    ''' </summary>
    Private Sub Salva()

        For Each docColl In ListaIDaEliminare
            ServiziDocumentoCollegato.EliminaCollegamento(docColl)
        Next

    End Sub

End Class
