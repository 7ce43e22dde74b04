' Merges the archived PDF attachments of business documents into one file, lists documents that
' have no attachment, opens a document's attachments and stamps each PDF attachment with the
' document's protocol details. Every method gets attachments from ArchiviazioneDM.CaricaAllegati,
' keyed by object type and DocEntry. The merge and the missing-attachment check collapse duplicate
' (ObjectType, DocEntry) pairs first. Document numbers, dates and partner codes are read from the
' company database through DI API business objects. Each of those objects is handed to
' ComUtils.Release once read.
Imports System.IO
Imports System.Data.SqlClient

Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi

Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Public Class ServiziArchiviazione

    ''' <summary>
    ''' Returns the output path, or an empty string when listaDoc is empty or no file name is
    ''' returned from the save step. If no existing PDF attachment is found, the path is still
    ''' returned but nothing is written there, so callers need File.Exists before using it.
    ''' </summary>
    Public Shared Function SalvaAllegatiConNome(listaDoc As List(Of Documento), promptSaveFile As Boolean, attributi() As String) As String
        Dim nomeFileOutput As String = ""

        Try
            If listaDoc.Count > 0 Then
                '<<<<<------  Parte aggiunta il 06 Agosto 2010  ------
                Dim listaDocDaProcessare As IEnumerable(Of Documento)

                If promptSaveFile Then
                    ' The dialog runs on its own thread. The name is read only after Join, so the
                    ' thread must have finished before FileName is used.
                    Using GF As New Common.GetFileName(Common.SBOPlugins.Enumerations.eFileDialog.SaveAs)
                        GF.AddExtension = True
                        GF.DefaultExt = "pdf"
                        GF.Filter = "File Adobe (*.PDF)|*.pdf"
                        GF.OverwritePrompt = True
                        GF.Title = "Indicare percorso e nome del file"

                        'define storage thread
                        Dim thdSepa01 As System.Threading.Thread = New System.Threading.Thread(AddressOf GF.GetFileName)
                        ' Windows Forms common dialogs need a single-threaded apartment, so the
                        ' thread is set to STA before Start.
                        thdSepa01.SetApartmentState(System.Threading.ApartmentState.STA)
                        thdSepa01.Start()

                        'wait for name
                        Do While thdSepa01.IsAlive = False
                            'do nothing
                        Loop

                        'execute thread
                        System.Threading.Thread.Sleep(1)
                        thdSepa01.Join()

                        nomeFileOutput = GF.FileName
                    End Using
                Else
                    ' GetTempFileName creates an empty .tmp file. It is deleted and only its name
                    ' is reused with a .pdf extension, so "tmp1.tmp" becomes "tmp1.pdf".
                    nomeFileOutput = System.IO.Path.GetTempFileName
                    System.IO.File.Delete(nomeFileOutput)
                    nomeFileOutput = System.IO.Path.ChangeExtension(nomeFileOutput, "pdf")
                End If

                '------  Fine parte aggiunta il 06 Agosto 2010  ------>>>>>
                If nomeFileOutput <> "" Then
                    ' The merge writes a new file, so any file already at the path is removed
                    ' first. In the dialog case the user has already confirmed the overwrite.
                    If System.IO.File.Exists(nomeFileOutput) Then
                        System.IO.File.Delete(nomeFileOutput)
                    End If

                    Dim nomiFiles As New List(Of String)

                    ' Rebuilds each Documento from just ObjectType and DocEntry, so other fields
                    ' are dropped. For example, input (13,5),(13,5),(14,5) yields two documents.
                    listaDocDaProcessare = (From d As Documento In listaDoc Select d.ObjectType, d.DocEntry Distinct).Select(Function(b) New Documento(b.ObjectType, b.DocEntry))

                    For Each doc As Documento In listaDocDaProcessare

                        Dim listaArc As List(Of DocArcAllegato) = ArchiviazioneDM.CaricaAllegati(doc.ObjectType, doc.DocEntry, attributi)

                        ' Pages are merged in this order: documents in the order they came, then
                        ' each document's attachments in load order.
                        For Each arc As DocArcAllegato In listaArc

                            ' Only attachments whose file exists and whose extension is .pdf in
                            ' any letter case are merged. Others are skipped silently.
                            If System.IO.File.Exists(arc.NomeCompletoFile) Then
                                If IO.Path.GetExtension(arc.NomeCompletoFile).ToUpper = ".PDF" Then
                                    nomiFiles.Add(arc.NomeCompletoFile)
                                End If
                            End If
                        Next
                    Next

                    If nomiFiles.Count > 0 Then
                        IBCommon.PDF.PdfLib.ConcatenaPdf(nomiFiles.ToArray, nomeFileOutput)
                    End If
                End If
            End If

            Return nomeFileOutput
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the caller's own Documento instances, the first of each duplicate group, after
    ''' filling in their number, date and partner fields. Empty input gives an empty list.
    ''' </summary>
    Public Shared Function DocumentiSenzaAllegato(listaDoc As List(Of Documento), attributi() As String) As List(Of Documento)
        Try
            Dim listaDocSenzaAllegato As New List(Of Documento)

            If listaDoc.Count > 0 Then
                'estrae i documenti privi di allegato
                ' Duplicate (ObjectType, DocEntry) pairs are collapsed, so each document is
                ' listed once.
                For Each doc As Documento In listaDoc.GroupBy(Function(d) New With {Key d.ObjectType, Key d.DocEntry}).Select(Function(g) g.First())
                    If ArchiviazioneDM.CaricaAllegati(doc.ObjectType, doc.DocEntry, attributi).Count = 0 Then
                        listaDocSenzaAllegato.Add(doc)
                    End If
                Next

                'completa con numero e data componendo la listaDoc
                If listaDocSenzaAllegato.Count > 0 Then
                    For Each doc As Documento In listaDocSenzaAllegato
                        ' ObjectType is held as a string, so it is compared with the journal-entry
                        ' type code rendered as text.
                        If doc.ObjectType = CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString Then
                            'Scrittura contabile.
                            Dim jeObj As SAPbobsCOM.JournalEntries = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
                            If jeObj.GetByKey(doc.DocEntry) Then
                                doc.DocNum = jeObj.Number
                                doc.DocDate = jeObj.ReferenceDate
                            Else
                                ' -1 marks a document that could not be found, so the loop below
                                ' drops it.
                                doc.DocNum = -1
                            End If
                            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(jeObj)
                        Else
                            'Documento AR.
                            Try
                                ' Every other object type is loaded as a marketing Documents
                                ' object. Any exception while loading it also marks the document
                                ' with -1.
                                Dim sapDoc As SAPbobsCOM.Documents = mdlMain.Company.GetBusinessObject(CType(doc.ObjectType, SAPbobsCOM.BoObjectTypes))

                                If sapDoc.GetByKey(doc.DocEntry) Then
                                    doc.DocNum = sapDoc.DocNum
                                    doc.DocDate = sapDoc.DocDate
                                    doc.CardCode = sapDoc.CardCode
                                    doc.CardName = sapDoc.CardName
                                Else
                                    doc.DocNum = -1
                                End If
                                PRINOFEN.Common.AppFX.Utils.ComUtils.Release(sapDoc)
                            Catch ex As Exception
                                doc.DocNum = -1
                            End Try
                        End If
                    Next
                    'elimina eventuali riferimenti a documenti inesistenti
                    For i As Integer = (listaDocSenzaAllegato.Count - 1) To 0 Step -1
                        If listaDocSenzaAllegato(i).DocNum = -1 Then
                            listaDocSenzaAllegato.RemoveAt(i)
                        End If
                    Next
                End If
            End If

            Return listaDocSenzaAllegato
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    Friend Shared Sub VisualizzaAllegati(objectType As String, docId As Integer)
        Dim allegati As New List(Of BO.DocArcAllegato)

        allegati = ArchiviazioneDM.CaricaAllegati(objectType, docId)

        ' No attachment shows a warning, one is opened directly and several open a form to choose
        ' from.
        Select Case allegati.Count
            Case 0
                Common.AddOn.StatusBarMsg("Non ci sono allegati per il documento corrente.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Case 1
                Try
                    'Lo apre.
                    Call Process.Start(allegati(0).NomeCompletoFile)
                Catch ex As System.Exception
                    'Eventuali errori durante l'apertura del file.
                    ServiziLog.LogException(ex)
                    ' Add-on message
                    Common.AddOn.sboApp.MessageBox("Errore durante l'apertura del file " & allegati(0).NomeCompletoFile, 1, "Ok", "", "")
                End Try
            Case Else 'Più di 1

                'Form che chiede quale allegato visualizzare.
                Call (New frmDocumentiAllegati(objectType, docId)).Show()
        End Select
    End Sub

    Friend Shared Sub ApplicaProtocolloSuAllegati(objType As String, docEntry As Integer)
        Dim infoDoc As SAPbobsCOM.Documents
        Dim strInfoDoc As String
        Dim allegati As List(Of BO.DocArcAllegato)
        Dim sourcePdfFile As String
        Dim destPdfFile As String

        ' Fetched before the Try so the outer Finally can release it even when the document is
        ' missing.
        infoDoc = mdlMain.Company.GetBusinessObject(CType(objType, SAPbobsCOM.BoObjectTypes))

        Try
            If infoDoc.GetByKey(docEntry) Then
                ' With DocNum 1234 and CardCode C001 this gives "Protocollo n°: 1234 - Registrato
                ' il: <date as dd.MM.yyyy> - Codice BP: C001".
                strInfoDoc = "Protocollo n°: " & infoDoc.DocNum.ToString & " - Registrato il: " & infoDoc.DocDate.ToString("dd.MM.yyyy") & " - Codice BP: " & infoDoc.CardCode

                ' For service documents, the account of the first line is added to the stamp.
                If infoDoc.DocType = SAPbobsCOM.BoDocumentTypes.dDocument_Service Then
                    infoDoc.Lines.SetCurrentLine(0)
                    strInfoDoc = strInfoDoc & " - Conto: " & infoDoc.Lines.AccountCode
                End If

                allegati = ArchiviazioneDM.CaricaAllegati(objType, docEntry)

                For Each allegato As BO.DocArcAllegato In allegati

                    If IO.Path.GetExtension(allegato.NomeCompletoFile).ToUpper <> ".PDF" Then Continue For

                    ' Same temp-name step as in SalvaAllegatiConNome: the .tmp file is removed and
                    ' a .pdf name is used.
                    sourcePdfFile = IO.Path.GetTempFileName
                    IO.File.Delete(sourcePdfFile)
                    sourcePdfFile = IO.Path.ChangeExtension(sourcePdfFile, "pdf")

                    Try
                        ' Resizing and stamping work on a temporary copy. The archived file is
                        ' overwritten only after both steps succeed, and Finally always removes
                        ' the copy.
                        IO.File.Copy(allegato.NomeCompletoFile, sourcePdfFile, True)

                        ' The page content is scaled by 0.97 before the text line is added at the
                        ' bottom.
                        IBCommon.PDF.PdfLib.Ridimensiona(sourcePdfFile, 0.97D)
                        IBCommon.PDF.PdfLib.InserisciTestoInfondo(sourcePdfFile, strInfoDoc, "Verdana", 8, True)

                        IO.File.Copy(sourcePdfFile, allegato.NomeCompletoFile, True)
                    Finally
                        IO.File.Delete(sourcePdfFile)
                    End Try
                Next
            Else
                ' Thrown inside the Try so the Finally still releases infoDoc.
                Throw New ApplicationException("Documento definitivo non trovato. (DocEntry: " & docEntry.ToString & ")")
            End If
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(infoDoc)
        End Try
    End Sub
End Class
