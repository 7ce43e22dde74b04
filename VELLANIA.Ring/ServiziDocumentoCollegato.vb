' Manages links between two documents of one object type: creating them after validation, deleting
' them and showing the linked documents to the user. Creation throws ValidationException with the
' message the validator left in the shared field. Listing and the duplicate check both go through
' DocumentoCollegatoDM.
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Common

Friend Class ServiziDocumentoCollegato

    Private Shared _MessaggioValidazione As String = ""

    Private Shared Function ValidaCreaCollegamento(ByVal docColl As BO.DocumentoCollegato) As Boolean

        ' Rejects self-links and links already present, looking only among the documents linked to
        ' IdOggetto1.
        If docColl.IdOggetto1 = docColl.IdOggetto2 Then
            _MessaggioValidazione = "Non è possibile collegare un documento con se stesso."
            Return False
        ElseIf ServiziDocumentoCollegato.GetDocumentiCollegati(docColl.ObjectType, docColl.IdOggetto1).Any(Function(d) d.DocEntry = docColl.IdOggetto2) Then
            _MessaggioValidazione = "I due documenti sono già collegati."
            Return False
        Else
            Return True
        End If


    End Function

    Friend Shared Function GetDocumentiCollegati(ByVal objectType As String, ByVal idOggetto As Integer) As IList(Of BO.Documento)

        Return DocumentoCollegatoDM.GetDocumentiCollegati(objectType, idOggetto)

    End Function

    Friend Shared Sub CreaCollegamento(ByVal docColl As BO.DocumentoCollegato)

        If ValidaCreaCollegamento(docColl) Then DocumentoCollegatoDM.Crea(docColl) Else Throw New ValidationException(_MessaggioValidazione)

    End Sub

    Friend Shared Sub EliminaCollegamento(ByVal DocColl As BO.DocumentoCollegato)

        ' Deletes with no validation.
        DocumentoCollegatoDM.Elimina(DocColl)

    End Sub

    Friend Shared Sub VisualizzaDocumentiCollegati(ByVal objectType As String, ByVal idOggetto As Integer)

        Dim Coll As IList(Of BO.Documento) = GetDocumentiCollegati(objectType, idOggetto)
        ' Zero results only shows a warning and one opens that document directly. Two or more open
        ' a list form, and the long status message is cleared once the form is shown.
        Select Case Coll.Count

            Case 0
                AddOn.StatusBarMsg("Nessun documento collegato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            Case 1
                AddOn.OpenBusinessObjectInApplication(Coll.First.DocEntry, objectType)

            Case Else
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Dim frmElencoDocumentiCollegati As New frmElencoDocumentiCollegati(objectType, idOggetto, Coll)
                frmElencoDocumentiCollegati.Show()
                AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

        End Select

    End Sub

End Class
