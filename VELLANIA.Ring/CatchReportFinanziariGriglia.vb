' Attaches to a financial report form that holds a matrix and offers a custom CSV export alongside
' the standard one. The constructor stores the form and matrix UIDs, then SetClass resolves the
' matrix and calls AddHandlers, and the unload branch of the item event undoes this. When the
' export menu is chosen on the selected form, the user picks standard, custom or cancel, and the
' custom choice goes to EsportaCsv. EsportaCsv reads the net matrix, writes semicolon-separated
' lines to a temporary file and opens it.
#Region "Imports statements"
Imports System.Text
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

#End Region

<CLSCompliant(False)>
Partial Public Class CatchReportFinanziariGriglia

  Private UID_Mtx As String
  ''' <summary>
  ''' Column positions within the rows of the net matrix: row type, account code, account
  ''' description and the two amount columns used by the custom export.
  ''' </summary>
  Const UID_ColTipoRiga As Integer = 0
  Const UID_ColCodiceConto As Integer = 3
  Const UID_ColDescrizioneConto As Integer = 4
  Const UID_ColPrimaColonna As Integer = 8
  Const UID_ColSecondaColonna As Integer = 10

#Region "Variabili di Form"

  'Form
  Private Form As SAPbouiCOM.Form
  Private FormUniqueID As String
  Private Mtx As SAPbouiCOM.Matrix

#End Region

  Public Sub New(ByVal formUID As String, ByVal matrixUID As String)

    Try
      FormUniqueID = formUID
      UID_Mtx = matrixUID
      Form = sboApp.Forms.Item(FormUniqueID)
      Form.Freeze(True)
      SetClass()
      Form.Freeze(False)
    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
    End Try



  End Sub

#Region "SetClass"

  Private Sub SetClass()

    SetControls()
    SetUDSAndBind()
    SetEventFilters()
    AddHandlers()

  End Sub

  Private Sub SetControls()

    Mtx = Form.Items.Item(UID_Mtx).Specific

  End Sub

  Private Sub SetUDSAndBind()

  End Sub

#End Region

#Region "EventFilters"

  Private Sub SetEventFilters()

  End Sub

#End Region

  Private Sub RemoveFilters()

  End Sub

#Region "Events"
  Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
    If pVal.FormUID = FormUniqueID Then
      If Not pVal.BeforeAction Then
        Select Case pVal.EventType
          Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
            RemoveFilters()

            RemoveHandlers()
        End Select
      End If
    End If
  End Sub

  Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

  End Sub

  Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

  End Sub

  Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    Try
      ' Acts before the standard handler runs, so setting BubbleEvent to False can suppress the
      ' built-in export.
      If Form.Selected AndAlso pVal.BeforeAction Then
        Select Case pVal.MenuUID
          Case "7169" 'conferma esportazione

            ' MessageBox returns the 1-based position of the clicked button: 1 is Standard, 2 is
            ' Personalizzata and 3 is Annulla.
            Select Case sboApp.MessageBox("Selezionare il tipo di esportazione: " & vbCrLf _
                           & "- Standard (con totali parziali)" & vbCrLf _
                           & "- Personalizzata (senza totali parziali)", , "Standard", "Personalizzata", "Annulla")

              Case 2
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                ' Exports the first and the second column, without trial-balance filtering.
                EsportaCsv(Mtx, UID_ColPrimaColonna, UID_ColSecondaColonna, Form.Title, False)
                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                ' The custom file replaces the standard export, and choosing Annulla suppresses
                ' both.
                BubbleEvent = False
              Case 3
                BubbleEvent = False
              ' Standard leaves BubbleEvent True, so the built-in export proceeds.
              Case Else
                Exit Select
            End Select

        End Select

      End If

    Catch ex As Exception
      ServiziLog.LogException(ex)
      AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
      sboApp.MessageBox("Errore durante l'operazione." & ex.ToString())
    End Try
  End Sub

  ''' <summary>
  ''' Either amount column can be Nothing, which leaves it out of both the header and the rows. When
  ''' bilancioVerifica is True, rows for which CatchBilancioVerificaGriglia.IsRigaBP returns True
  ''' are also skipped.
  ''' </summary>
  Friend Shared Sub EsportaCsv(ByVal mtx As SAPbouiCOM.Matrix, _
                                 ByVal idPrimaColonna As Integer?, _
                                 ByVal idSecondaColonna As Integer?, _
                                 ByVal titoloForm As String, _
                                 ByVal bilancioVerifica As Boolean)


    Dim oMat As XmlStructure.Matrix = ServiziMatrix.GetNetMatrix(mtx)
    Dim oSB As New StringBuilder

    Dim str As String
    Dim stringa As String
    Dim codiceConto As String
    Dim desc As String
    Dim i As Integer

    'intestazione
    str = "Tipo;Conto;Descrizione conto;"
    ' The header has three fixed fields plus one title per non-Nothing amount column, and every
    ' field ends with a semicolon.
    If idPrimaColonna IsNot Nothing Then str &= oMat.ColumnsInfo(idPrimaColonna.Value).Title & ";"
    If idSecondaColonna IsNot Nothing Then str &= oMat.ColumnsInfo(idSecondaColonna.Value).Title & ";"
    oSB.AppendLine(str)

    For Each riga As XmlStructure.MatrixRow In oMat.Rows
      stringa = riga.Columns(UID_ColTipoRiga).Value
      ' Only rows whose type column is "Y" are exported. Rows with an empty account code are
      ' dropped as well, so no line is written for them.
      If stringa = "Y" Then
        If bilancioVerifica Then
          If CatchBilancioVerificaGriglia.IsRigaBP(riga) Then
            Continue For
          End If
        End If
        str = stringa & ";"

        'Conto
        codiceConto = riga.Columns(UID_ColCodiceConto).Value.Trim
        If codiceConto <> "" Then
          ' Each account gets a one-letter prefix from its group mask. For example, account 1010
          ' is written as A1010 with mask 1, as C1010 with mask 5, and as ?1010 with an unmatched
          ' mask.
          Select Case VELLANIA.Common.DAL.ChartOfAccountsDM.GetGroupMask(codiceConto)
            Case 1
              codiceConto = "A" & codiceConto
            Case 2, 3
              codiceConto = "P" & codiceConto
            Case 4
              codiceConto = "R" & codiceConto
            Case 5, 6, 7, 8
              codiceConto = "C" & codiceConto
            Case Else
              codiceConto = "?" & codiceConto
              'Impossibile determinare il tipo di conto
              Exit Select

          End Select

          str &= codiceConto & ";"

          'descrizione
          desc = riga.Columns(UID_ColDescrizioneConto).Value
          ' Keeps only the text after the first hyphen, so "10 - Cassa" becomes "Cassa", while a
          ' description without a hyphen is kept whole.
          i = desc.IndexOf("-")
          If i <> -1 Then desc = desc.Substring(i + 1).Trim
          str &= desc & ";"

          If idPrimaColonna IsNot Nothing Then
            ' Amounts lose the local currency suffix, and accounting-style parentheses become a
            ' minus sign. With EUR as the local currency, "(150,00 EUR)" becomes "-150,00".
            Dim val As String = riga.Columns(idPrimaColonna.Value).Value _
                                              .Replace(" " & Context.B1Params.DivisaLocale, "")
            val = val.Replace("(", "-").Replace(")", "")
            str &= val & ";"

          End If
          If idSecondaColonna IsNot Nothing Then
            Dim val As String = riga.Columns(idSecondaColonna.Value).Value _
                                                .Replace(" " & Context.B1Params.DivisaLocale, "")
            val = val.Replace("(", "-").Replace(")", "")
            str &= val & ";"
          End If

          oSB.AppendLine(str)

        End If

      End If

    Next
    ' The random part keeps repeated exports of the same report from overwriting each other.
    ' Process.Start opens the file with the application associated with .csv.
    Dim fileName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, titoloForm & "_" & System.IO.Path.GetRandomFileName & ".csv")
    System.IO.File.WriteAllText(fileName, oSB.ToString)
    Process.Start(fileName)
  End Sub

#End Region

End Class
