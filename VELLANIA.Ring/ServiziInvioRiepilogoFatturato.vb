' Emails each customer a summary of the given invoices and credit notes, with the merged PDF
' attachments of those documents attached. The sender address comes from the current user's
' record. The documents are loaded as DI API objects and grouped by customer code. For each
' customer whose U_BRABENEX_IRFMAIL field holds addresses, the merged PDF is built through
' ServiziArchiviazione.SalvaAllegatiConNome on a temp path. An HTML table is then built, the mail
' is sent over the SMTP server set in RingParams, and a closed note activity is logged on the
' customer. The mail is sent before the activity is added, and the loaded documents are released
' in the outer Finally.
Imports System.Windows.Forms

Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX
Imports VELLANIA.Common

Imports VELLANIA.Ring.BO

Friend Class ServiziInvioRiepilogoFatturato

    ''' <summary>
    ''' Throws before sending anything if the current user has no email. A customer with an empty
    ''' mail field is skipped. A customer that cannot be found throws and ends the loop, while
    ''' earlier customers have already been mailed.
    ''' </summary>
    Public Shared Sub InviaRiepilogoFatturato(listaDoc As List(Of Documento), oggettoMail As String, corpoMail As String, ccnMail As String)
        Dim allegato As String = ""
        Dim sapListaDoc As List(Of SAPbobsCOM.Documents) = Nothing
        Dim cartellaAllegati As String = ""

        Try
            Dim USR As SAPbobsCOM.Users = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers)
            Dim mittenteMail As String = ""

            If USR.GetByKey(DataContextBase.Company.UserSignature) Then
                mittenteMail = USR.eMail
            End If
            Utils.ComUtils.Release(USR)

            If mittenteMail.Length = 0 Then
                Throw New ApplicationException("Nessun idirizzo e-mail impostato per l'utente corrente.")
            End If

            ' Documents that cannot be loaded are left out without notice.
            sapListaDoc = GetSapDocList(listaDoc)

            For Each clientCode As String In (From Doc In sapListaDoc Select Doc.CardCode).Distinct()
                ' This query is deferred and is run again by each method it is passed to.
                Dim sapListaDocByCliente = From SapDoc In sapListaDoc Where SapDoc.CardCode = clientCode
                Dim indirizziMail As String = ""

                Dim BP As SAPbobsCOM.BusinessPartners = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)

                Try
                    If BP.GetByKey(clientCode) Then
                        indirizziMail = BP.UserFields.Fields.Item("U_BRABENEX_IRFMAIL").Value.ToString
                        If indirizziMail.Length > 0 Then

                            ' When the customer has no PDF attachments, this is a path with no
                            ' file behind it, and the mail then goes out without an attachment.
                            allegato = ConcatenaPdf(sapListaDocByCliente)

                            Dim riepilogoHTML As String = GetRiepilogoHtml(sapListaDocByCliente)

                            ' cartellaAllegati is passed here as an empty string.
                            InviaMailRiepilogoFatturato(indirizziMail, oggettoMail, corpoMail, riepilogoHTML, cartellaAllegati, allegato, ccnMail, mittenteMail)

                            ' Reached only after Send returns, so a send failure logs no activity
                            ' and stops the remaining customers.
                            CreaAttivitaBp(clientCode, sapListaDocByCliente)
                        End If
                    Else
                        Throw New ApplicationException("Cliente " & clientCode & " non trovato.")
                    End If

                Finally
                    Utils.ComUtils.Release(BP)
                    ' The customer's attachment, once made, is deleted whether its mail went out or not.
                    If IO.File.Exists(allegato) Then
                        IO.File.Delete(allegato)
                    End If
                End Try
            Next

        Catch ex As System.Exception
            Throw
        Finally
            ' Runs on success or failure, releasing every document GetSapDocList loaded.
            If Not sapListaDoc Is Nothing Then
                For Each doc As SAPbobsCOM.Documents In sapListaDoc
                    Utils.ComUtils.Release(doc)
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates one business object per input entry. An entry that is not found or that throws is
    ''' released and skipped. The caller owns the returned objects and must release them.
    ''' </summary>
    Private Shared Function GetSapDocList(listaDoc As List(Of Documento)) As List(Of SAPbobsCOM.Documents)
        Dim sapListaDoc As New List(Of SAPbobsCOM.Documents)
        Dim SapDoc As SAPbobsCOM.Documents

        For Each ring_doc As Documento In listaDoc
            Try
                ' Reset so the Catch never releases the previous iteration's object, which is
                ' already in the list.
                SapDoc = Nothing
                SapDoc = DataContextBase.Company.GetBusinessObject(ring_doc.ObjectType)
                If SapDoc.GetByKey(ring_doc.DocEntry) Then
                    sapListaDoc.Add(SapDoc)
                Else
                    Utils.ComUtils.Release(SapDoc)
                End If
            Catch ex As System.Exception
                'ignora documento.
                Utils.ComUtils.Release(SapDoc)
            End Try
        Next

        Return sapListaDoc
    End Function

    Private Shared Sub InviaMailRiepilogoFatturato(recipient As String, oggettoMail As String, corpoMail As String, riepilogoHtml As String, cartellaAllegati As String, pdfConcatenato As String, ccnMail As String, mittenteMail As String)

        Using SMTP As New Mail.SmtpMail(RingParams.ServerSmtp.Server, RingParams.ServerSmtp.Utente, RingParams.ServerSmtp.Password, RingParams.ServerSmtp.Porta)
            SMTP.From = mittenteMail

            ' Each semicolon-separated address becomes its own recipient.
            For Each address As String In SplitAddress(recipient)
                SMTP.AddRecipient(address)
            Next
            SMTP.Subject = oggettoMail
            If ccnMail.Length > 0 Then
                For Each address As String In SplitAddress(ccnMail)
                    SMTP.AddBccRecipient(address)
                Next
            End If

            Dim messaggio As String = "<p style=""font-family:Verdana;font-size:x-small"">" & corpoMail & "</p>"
            ' CChar(vbCrLf) yields only the carriage return, so each CR becomes "<br/>" and the
            ' following LF stays in the text as whitespace.
            messaggio = messaggio.Replace(CChar(vbCrLf), "<br/>")
            ' The HTML table follows the paragraph holding the body text.
            messaggio += vbCrLf + riepilogoHtml

            SMTP.Body = messaggio

            'Il parametro cartellaAllegati è solo per completezza e compatibilità con il precedente invio mail "massivo".
            If IO.File.Exists(pdfConcatenato) Then
                SMTP.AddAttachment(pdfConcatenato)
            End If

            SMTP.Send()
        End Using

    End Sub

    ''' <summary>
    ''' "a;b;" gives {"a","b"}, since empty pieces are dropped but pieces are not trimmed. A value
    ''' without ";" is trimmed, and an empty value gives one empty element.
    ''' </summary>
    Private Shared Function SplitAddress(address As String) As String()
        Dim addresses() As String

        If address = "" Then
            addresses = {""}
        Else
            If address.Contains(";") Then
                addresses = address.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Else
                addresses = {address.Trim}
            End If
        End If

        Return addresses
    End Function

    ''' <summary>
    ''' Passes False so the merge goes to a temp path. Only attachments with the attribute code set
    ''' in RingParams are included.
    ''' </summary>
    Private Shared Function ConcatenaPdf(sapDocs As IEnumerable(Of SAPbobsCOM.Documents)) As String
        Dim listaDoc As New List(Of Documento)
        For Each sapDoc As SAPbobsCOM.Documents In sapDocs
            listaDoc.Add(New Documento(sapDoc.DocObjectCodeEx, sapDoc.DocEntry))
        Next

        Return ServiziArchiviazione.SalvaAllegatiConNome(listaDoc, False, {RingParams.InvioRiepilogoFatturato.CodiceAttributo})
    End Function

    Private Shared Function GetRiepilogoHtml(sapDocs As IEnumerable(Of SAPbobsCOM.Documents)) As String

        Dim strBuilder As New Text.StringBuilder
        Dim EsisteCampoNumeroOrdine As Boolean

        ' Whether the job column exists is decided from the first line of the first document only,
        ' and that answer is applied to every row.
        If sapDocs.Count > 0 Then
            sapDocs(0).Lines.SetCurrentLine(0)
            EsisteCampoNumeroOrdine = EsisteCampoUtente(sapDocs(0).Lines.UserFields.Fields, "U_BRABENEX_OR_NOD")
        End If

        strBuilder.AppendLine("<head>     <style type=""text/css""> " &
       ".header         {             " &
       "font-weight: bold;             " &
       "font-family: Verdana;             " &
       "font-size: x-small;             " &
       "background-color: #99CCFF;         " &
       "} " &
       ".row         {             " &
       "font-family: Verdana;             " &
       "font-size: xx-small;             " &
       "background-color: ""WhiteSmoke""        " &
       "}     " &
       "</style> </head>")

        strBuilder.AppendLine("<table border='1px' cellpadding='3' cellspacing='2'>")
        strBuilder.AppendLine("<tr class=""header"">")
        strBuilder.Append("<td>Type</td>")
        strBuilder.Append("<td>Document</td>")
        strBuilder.Append("<td align='center'>Doc. date</td>")
        strBuilder.Append("<td>Currency</td>")
        strBuilder.Append("<td>Amount</td>")
        strBuilder.Append("<td align='right'>" & "VAT(amount)" & "</td>")
        strBuilder.AppendLine("<td align='right'>" & "Total(amount)" & "</td>")
        ' The purchase-order column is always present and is filled from NumAtCard, or "-" when
        ' that is empty.
        strBuilder.AppendLine("<td>" & "P.Order" & "</td>")
        'se esiste il campo numero ordine, allora aggiunge intestazione colonna "Jobs".
        If EsisteCampoNumeroOrdine Then
            strBuilder.AppendLine("<td align='right'>" & "LVF job" & "</td>")
        End If
        strBuilder.AppendLine("</tr>")

        For Each sapDoc As SAPbobsCOM.Documents In sapDocs
            strBuilder.AppendLine("<tr class=""row"">")
            strBuilder.Append("<td>")
            ' Only invoices and credit notes get a label; any other type leaves the cell empty.
            Select Case sapDoc.DocObjectCode
                Case SAPbobsCOM.BoObjectTypes.oInvoices
                    strBuilder.Append("Invoice")
                Case SAPbobsCOM.BoObjectTypes.oCreditNotes
                    strBuilder.Append("Credit note")
                Case Else
                    strBuilder.Append("")
            End Select
            strBuilder.Append("</td>")
            strBuilder.Append("<td align='right'>")
            strBuilder.Append(sapDoc.DocNum.ToString)
            strBuilder.Append("</td>")
            strBuilder.Append("<td>")
            strBuilder.Append(sapDoc.DocDate.ToString("dd/MM/yyyy"))
            strBuilder.Append("</td>")
            strBuilder.Append("<td>")
            strBuilder.Append(sapDoc.DocCurrency)
            strBuilder.Append("</td>")
            strBuilder.Append("<td align='right'>")
            ' Foreign-currency totals are used when DocTotalFc is positive, and local totals
            ' otherwise. The same test drives all three amount columns, so they stay in one
            ' currency. DocTotal 122 with VatSum 22 shows Amount 100, VAT 22 and Total 122.
            If sapDoc.DocTotalFc > 0 Then
                strBuilder.Append((sapDoc.DocTotalFc - sapDoc.VatSumFc).ToString)
            Else
                strBuilder.Append((sapDoc.DocTotal - sapDoc.VatSum).ToString)
            End If
            strBuilder.Append("</td>")
            strBuilder.Append("<td align='right'>")
            If sapDoc.DocTotalFc > 0 Then
                strBuilder.Append(sapDoc.VatSumFc.ToString)
            Else
                strBuilder.Append(sapDoc.VatSum.ToString)
            End If
            strBuilder.Append("</td>")
            strBuilder.Append("<td align='right'>")
            If sapDoc.DocTotalFc > 0 Then
                strBuilder.Append(sapDoc.DocTotalFc.ToString)
            Else
                strBuilder.Append(sapDoc.DocTotal.ToString)
            End If
            strBuilder.AppendLine("</td>")
            strBuilder.Append("<td>")
            If sapDoc.NumAtCard = "" Then
                strBuilder.Append("-")
            Else
                strBuilder.Append(sapDoc.NumAtCard)
            End If
            strBuilder.Append("</td>")

            If EsisteCampoNumeroOrdine Then
                strBuilder.Append("<td align='right'>")
                sapDoc.Lines.SetCurrentLine(0)
                ' Read from the document's first line. Zero or a negative value is shown as "-".
                Dim numeroLavoro As Integer = CInt(sapDoc.Lines.UserFields.Fields.Item("U_BRABENEX_OR_NOD").Value)
                If numeroLavoro > 0 Then
                    strBuilder.Append(numeroLavoro.ToString)
                Else
                    strBuilder.Append("-")
                End If
                strBuilder.Append("</td>")
            End If

            strBuilder.AppendLine("</tr>")
        Next

        strBuilder.AppendLine("</table>")

        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Compares field names without regard to letter case, returning at the first match.
    ''' </summary>
    Private Shared Function EsisteCampoUtente(fields As SAPbobsCOM.Fields, fieldName As String) As Boolean
        For Each field As SAPbobsCOM.Field In fields
            If field.Name.ToUpper = fieldName.ToUpper Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Records the mailing as a closed note activity on the customer, assigned to the current user
    ''' and dated now. The notes list every document in the summary.
    ''' </summary>
    Private Shared Sub CreaAttivitaBp(cardCode As String, sapDocs As IEnumerable(Of SAPbobsCOM.Documents))
        Dim Actividad As SAPbobsCOM.Contacts
        Actividad = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oContacts)
        Actividad.Activity = SAPbobsCOM.BoActivities.cn_Note
        Actividad.ActivityType = RingParams.InvioRiepilogoFatturato.TipoAttivita
        Actividad.CardCode = cardCode
        Actividad.HandledBy = DataContextBase.Company.UserSignature
        Actividad.Details = "Invio riepilogo fatturato"
        Actividad.StartDate = Date.Today
        Actividad.StartTime = Date.Now
        Actividad.Closed = SAPbobsCOM.BoYesNoEnum.tYES
        Dim tmpElenco As String = "Invio riepilogo fatturato per i documenti: " + vbCrLf

        For Each sapDoc As SAPbobsCOM.Documents In sapDocs
            Select Case sapDoc.DocObjectCode
                Case SAPbobsCOM.BoObjectTypes.oInvoices
                    tmpElenco += "Fattura"
                Case SAPbobsCOM.BoObjectTypes.oCreditNotes
                    tmpElenco += "Nota di credito"
                Case Else
                    ' Other types fall back to the enum's name.
                    tmpElenco += sapDoc.DocObjectCode.ToString
            End Select
            ' Each document adds one line, such as "Fattura numero 1234 del " followed by the date
            ' as dd.MM.yyyy.
            tmpElenco += " numero " + sapDoc.DocNum.ToString + " del " + sapDoc.DocDate.ToString("dd.MM.yyyy") + vbCrLf
        Next

        Actividad.Notes = tmpElenco

        Try
            ' Add returns non-zero on failure. The DI API's last error code and description are
            ' put into the exception, and Finally still releases the object.
            If Actividad.Add <> 0 Then
                Throw New ApplicationException("Errore nel metodo " & System.Reflection.MethodBase.GetCurrentMethod.Name & ": " & DataContextBase.Company.GetLastErrorCode & " " & DataContextBase.Company.GetLastErrorDescription)
            End If
        Finally
            Utils.ComUtils.Release(Actividad)
        End Try
    End Sub

End Class
