' Hooks an open SAP Business One form whose data source RTM1 holds exchange-rate difference rows,
' and adds a custom CSV export to menu 7169. SetForm prepares the form and wires application
' events through AddHandlers, and form unload calls RemoveHandlers. When 7169 is chosen on this
' form, the user picks standard or custom export. The custom path walks every RTM1 row, loads its
' journal entry by TransId and then the sales or purchase document that created it. It writes one
' semicolon-separated line per row to a temporary .csv file and opens that file.
Imports System.Drawing.Printing
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX
Partial Public Class CatchDiffCambiDettaglio

    ''' <summary>
    ''' Bound in the constructor to the form with the given UID; the menu handler reads its Selected
    ''' state and the RTM1 data source.
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String


    Sub New(ByVal formUID As String)
        Try
            Me.FormUniqueID = formUID

            Me.Form = AddOn.sboApp.Forms.Item(Me.FormUniqueID)
            Me.Form.Freeze(True)

            ' Controls are set up first, then data sources, then handlers, so events only reach
            ' the object once setup has finished.
            SetForm()

            Me.Form.Freeze(False)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        AddHandlers()
    End Sub

    Private Sub SetControls()


    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only after-action events of this form instance are handled; on unload the handlers are
        ' detached so the object stops receiving application-wide events for a form that no longer
        ' exists.
        If pVal.FormUID = Me.FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveHandlers()
            End Select
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Handled before SAP runs its own action, so that setting BubbleEvent to False can
            ' suppress the standard behaviour; Form.Selected limits this to the active form.
            If Me.Form.Selected AndAlso pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case "7169"
                        ' MessageBox returns the 1-based index of the button pressed: 1 Standard,
                        ' 2 Personalizzata, 3 Annulla.
                        Select Case sboApp.MessageBox("Selezionare il tipo di esportazione: " & vbNewLine _
                                                  & "- Standard SAP Business One" & vbNewLine _
                                                  & "- Personalizzata", 1, "Standard", "Personalizzata", "Annulla")
                            ' BubbleEvent is left untouched, so SAP's built-in handling of 7169
                            ' goes ahead.
                            Case 1 'Standard

                            Case 2 'Custom
                                Common.AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                                EsportaCsv()
                                Common.AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                                ' Stops SAP from also running its standard action after the custom
                                ' export.
                                BubbleEvent = False
                            Case 3 'Annulla
                                BubbleEvent = False
                        End Select


                End Select
            End If
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            Common.AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    Private Sub EsportaCsv()

        Dim ret As String
        Dim sb As New Text.StringBuilder

        Dim jrn As SAPbobsCOM.JournalEntries
        Dim dtRighe As SAPbouiCOM.DBDataSource
        Dim doc As SAPbobsCOM.Documents = Nothing

        ' The output is a title line, a header line, then one line per RTM1 row; with an empty
        ' data source only the two header lines are written.
        ret = "Differenze Cambi;"
        sb.AppendLine(ret)

        ret = "Tipo doc.;Nr. doc.;Data doc.;Cod. BP;Ragione sociale;Saldo;Saldo (DE);Divisa;Aliquota;Saldo adeguato;Differenza;"
        sb.AppendLine(ret)

        ' A single JournalEntries object is reused for all rows through GetByKey.
        jrn = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
        dtRighe = Form.DataSources.DBDataSources.Item("RTM1")

        For i As Integer = 0 To dtRighe.Size - 1

            If jrn.GetByKey(CInt(dtRighe.GetValue("TransId", i))) Then

                Dim type As String
                ' The origin type of the entry picks which document object to load; any other type
                ' writes a line naming the type, and Continue For skips both the row append and
                ' the release below.
                Select Case jrn.OriginalJournal
                    Case SAPbobsCOM.TransTypesEnum.ttARInvoice
                        doc = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oInvoices)
                        type = "Fattura in uscita"
                    Case SAPbobsCOM.TransTypesEnum.ttARCredItnote
                        doc = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCreditNotes)
                        type = "Nota di credito vendite"
                    Case SAPbobsCOM.TransTypesEnum.ttAPInvoice
                        doc = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
                        type = "Fattura in entrata"
                    Case SAPbobsCOM.TransTypesEnum.ttAPCreditNote
                        doc = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)
                        type = "Nota di credito acquisti"
                    Case Else
                        ret = "Documento di origine non gestito: " & jrn.OriginalJournal.ToString & ";"
                        sb.AppendLine(ret)
                        Continue For
                End Select

                ' For these four origin types, jrn.Original is used as the key of the source
                ' document.
                If doc.GetByKey(jrn.Original) Then

                    Dim saldoAd As Double

                    ret = ""
                    ret &= type & ";"
                    ret &= doc.DocNum.ToString & ";"
                    ret &= doc.DocDate.ToString("dd/MM/yyyy") & ";"
                    ret &= doc.CardCode & ";"
                    ret &= doc.CardName & ";"
                    ' Val reads the leading number of the string and always treats "." as the
                    ' decimal separator, while ToString writes the value using the current
                    ' culture.
                    ret &= Val(dtRighe.GetValue("Balance", i)).ToString & ";"
                    ret &= Val(dtRighe.GetValue("FrnBlnc", i)).ToString & ";"
                    ret &= doc.DocCurrency & ";"
                    ret &= Val(dtRighe.GetValue("RevalRate", i)).ToString & ";"
                    ' The adjusted balance is the foreign balance times the revaluation rate; for
                    ' example, FrnBlnc 1000 and RevalRate 1.1 give 1100.
                    saldoAd = Val(dtRighe.GetValue("FrnBlnc", i)) * Val(dtRighe.GetValue("RevalRate", i))
                    ret &= saldoAd.ToString & ";"
                    ' Delta is the last column, so no trailing separator is added.
                    ret &= Val(dtRighe.GetValue("Delta", i)).ToString

                Else
                    ret = "Documento di origine non trovato: " & type & " docentry: " & jrn.Original.ToString & ";"
                End If

            Else
                ret = "Prima nota non trovata !! (" & dtRighe.GetValue("TransId", i).ToString & ");"
            End If

            sb.AppendLine(ret)

            ' Frees this row's document COM object; the next handled row gets a new one from
            ' GetBusinessObject.
            Global.PRINOFEN.Common.AppFX.Utils.ComUtils.Release(doc)
        Next

        Global.PRINOFEN.Common.AppFX.Utils.ComUtils.Release(jrn)

        ' GetTempFileName creates an empty temporary file and returns its path. The export is
        ' written to a separate file in the same folder, named "DifferenzeCambi_" plus that file's
        ' base name plus ".csv".
        Dim temp As String = IO.Path.GetTempFileName
        IO.Path.ChangeExtension(temp, ".csv")
        temp = IO.Path.GetDirectoryName(temp) & "\DifferenzeCambi_" & IO.Path.GetFileNameWithoutExtension(temp) & ".csv"
        IO.File.WriteAllText(temp, sb.ToString)

        ' Starting a file path opens it with the application associated with .csv.
        Process.Start(temp)
    End Sub

End Class
