' Flags the journal-entry lines tied to a marketing document as CONAI lines, and builds the CONAI
' purchases report. AggiornaPrimaNotaDaDocumento loads the document by object type and key, then
' opens its journal entry through TransNum. It hands both to AggiornaRighePrimaNota, which sets
' the flag and saves. A missing document or journal entry raises ApplicationException.
' GetReportConaiAcquisti asks ConaiDM for report rows in a date range and returns a filled report,
' or Nothing when there are no rows.
Imports VELLANIA.Ring.DAL

Friend Class ServiziConai

    Friend Shared Function AggiornaPrimaNotaDaDocumento(ByVal objType As String,
                                                   ByVal docEntry As Integer) As Integer
        ' objType must hold a numeric object type code, such as "18". CType turns that string into
        ' the matching BoObjectTypes value.
        Dim sboDoc As SAPbobsCOM.Documents = Company.GetBusinessObject(CType(objType, SAPbobsCOM.BoObjectTypes))
        Dim sboPN As SAPbobsCOM.JournalEntries

        If sboDoc.GetByKey(docEntry) Then
            'apro la prima nota associata
            sboPN = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
            If sboPN.GetByKey(sboDoc.TransNum) Then
                AggiornaRighePrimaNota(sboDoc, sboPN)
                ' The returned value is the key of the journal entry that was flagged and saved.
                Return sboDoc.TransNum
            Else
                Throw New ApplicationException("Prima nota non trovata.")
            End If
        Else
            Throw New ApplicationException("Documento non trovato.")
        End If

    End Function

    ''' <summary>
    ''' Each document line is compared with each journal line. Any journal line whose AccountCode
    ''' matches at least one document line gets U_BRABENEX_CONAI = "Y". Lines with no match keep
    ''' their current value.
    ''' </summary>
    Private Shared Sub AggiornaRighePrimaNota(ByVal doc As SAPbobsCOM.Documents, ByVal pn As SAPbobsCOM.JournalEntries)

        For i As Integer = 0 To doc.Lines.Count - 1
            doc.Lines.SetCurrentLine(i)

            For y As Integer = 0 To pn.Lines.Count - 1
                pn.Lines.SetCurrentLine(y)

                If doc.Lines.AccountCode = pn.Lines.AccountCode Then
                    pn.Lines.UserFields.Fields.Item("U_BRABENEX_CONAI").Value = "Y"
                End If

            Next
        Next

        ' All flag changes are saved by this single Update. A nonzero result is a failure, and its
        ' code and text are read from Company.
        If pn.Update() <> 0 Then
            Throw New ApplicationException("Errore durante il salvataggio della prima nota: " &
                                           Company.GetLastErrorCode() & " " &
                                           Company.GetLastErrorDescription())
        End If


    End Sub

    Public Shared Function GetReportConaiAcquisti(ByVal dataDa As Date, ByVal dataA As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim info As SAPbobsCOM.AdminInfo = Company.GetCompanyService().GetAdminInfo
        Dim listaConaiAcquisti = ConaiDM.GetDtoRptConaiAcquisti(dataDa, dataA)

        ' When there are no rows, no report is built and callers get Nothing, so they must check
        ' the result before showing it.
        If listaConaiAcquisti.Any Then
            Dim rptConaiAcquisti As New rptConaiAcquisti

            rptConaiAcquisti.SetDataSource(listaConaiAcquisti)
            rptConaiAcquisti.SetParameterValue("CompanyName", info.CompanyName)
            rptConaiAcquisti.SetParameterValue("DataRegistrazioneDa", dataDa)
            rptConaiAcquisti.SetParameterValue("DataRegistrazioneA", dataA)

            Return rptConaiAcquisti
        Else
            Return Nothing
        End If


    End Function

End Class
