' Reads open installments of sales and purchase documents through the data layer and turns a
' selection of them into incoming payments through the SAP Business One DI API. The two query
' functions pass the filter straight to the data layer. Salva groups the installments, then
' builds, adds and releases one Payments object per group, with one invoice line per installment.
' GetContoBancaByPagamento maps a payment method's default house bank account to its GL account.
Imports PRINOFEN.Common.AppFX.Utils

Friend Class ServiziPagamentoMassivoEntrata

#Region " Query "

    ''' <summary>
    ''' Ottiene la lista delle Rate Aperte dei Documenti di Vendita (Fatture, Note di Credito) raggruppate per Business Partner, Filiale
    ''' </summary>
    Public Shared Function GetRateAperteFattureVendita(q As BO.DtoPagamentoMassivoEntrataQuery) As IList(Of BO.DtoPagamentoMassivoEntrata)
        Return DAL.PagamentoMassivoEntrataDM.GetRateAperteFattureVendita(q)
    End Function

    ''' <summary>
    ''' Ottiene la lista delle Rate Aperte dei Documenti di Acquisto raggruppate per Business Partner, Filiale
    ''' </summary>
    Public Shared Function GetRateAperteDocumentiAcquisto(q As BO.DtoPagamentoMassivoEntrataQuery) As IList(Of BO.DtoPagamentoMassivoEntrata)
        Return DAL.PagamentoMassivoEntrataDM.GetRateAperteDocumentiAcquisto(q)
    End Function

#End Region

    Public Shared Sub Salva(tipoDocPagamento As SAPbobsCOM.BoRcptTypes, _
                            lista As IList(Of BO.DtoPagamentoMassivoEntrata), _
                            idSerie As Integer, _
                            dataBonifico As DateTime, _
                            riferimento As String, _
                            codiceContoBancaDefault As String, _
                            creaUnPagamentoPerOgniRata As Boolean)
        ' The installments are grouped by partner, bank account and branch. When
        ' creaUnPagamentoPerOgniRata is False, SplitRata is "" and every matching installment
        ' shares one payment. When it is True, the key joins object type, DocEntry and installment
        ' number, so each installment gets its own payment. TotPagamento sums ImportoPagamento and
        ' becomes the transfer amount.
        For Each x In (From Rata In lista Group By CardCode = Rata.CardCode, CodiceContoBanca = Rata.CodiceContoBanca, IdFiliale = Rata.IdFiliale, SplitRata = If(creaUnPagamentoPerOgniRata, String.Format("{0}-{1}-{2}", Rata.TipoOggetto, Rata.DocEntry, Rata.NumRata), "") Into Rate = Group, TotPagamento = Sum(Rata.ImportoPagamento))
            Dim pag As SAPbobsCOM.Payments = CType(mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oIncomingPayments), SAPbobsCOM.Payments)
            pag.Series = idSerie
            pag.DocType = tipoDocPagamento
            pag.CardCode = x.CardCode
            pag.DocDate = dataBonifico
            pag.DueDate = dataBonifico
            pag.TaxDate = dataBonifico
            pag.VatDate = dataBonifico
            pag.HandWritten = SAPbobsCOM.BoYesNoEnum.tNO
            ' The reference is padded and then cut to exactly 8 characters. "AB" becomes "AB"
            ' followed by six spaces, and "BONIFICO01" becomes "BONIFICO". riferimento must not be
            ' Nothing.
            pag.CounterReference = riferimento.PadRight(8).Substring(0, 8)
            ' A group with a blank bank account falls back to codiceContoBancaDefault.
            pag.TransferAccount = If(String.IsNullOrWhiteSpace(x.CodiceContoBanca), codiceContoBancaDefault, x.CodiceContoBanca)
            pag.TransferDate = dataBonifico
            pag.TransferReference = riferimento
            pag.TransferSum = x.TotPagamento
            ' The branch is set only when the group has one, so the payment is not tied to a
            ' branch otherwise.
            If x.IdFiliale.HasValue Then pag.BPLID = x.IdFiliale.Value
            Dim firstRow As Boolean = True
            For Each rata In x.Rate
                ' The Invoices collection already holds a current row, so Add is needed only from
                ' the second installment on.
                If Not firstRow Then pag.Invoices.Add()
                Select Case rata.TipoOggetto
                    Case SAPbobsCOM.BoObjectTypes.oInvoices
                        pag.Invoices.InvoiceType = SAPbobsCOM.BoRcptInvTypes.it_Invoice
                    Case SAPbobsCOM.BoObjectTypes.oCreditNotes
                        pag.Invoices.InvoiceType = SAPbobsCOM.BoRcptInvTypes.it_CredItnote
                    Case SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
                        pag.Invoices.InvoiceType = SAPbobsCOM.BoRcptInvTypes.it_PurchaseInvoice
                    Case SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
                        pag.Invoices.InvoiceType = SAPbobsCOM.BoRcptInvTypes.it_PurchaseCreditNote
                    Case Else
                        ' The object is released before throwing. Payments added for earlier
                        ' groups stay in place, because this method does no rollback.
                        ComUtils.Release(pag)
                        Throw New ValidationException(String.Format("Tipo oggetto '{0}' non supportato.", rata.TipoOggetto))
                End Select
                pag.Invoices.DocEntry = rata.DocEntry
                pag.Invoices.TotalDiscount = rata.ImportoSconto
                pag.Invoices.SumApplied = rata.ImportoPagamento
                pag.Invoices.InstallmentId = rata.NumRata
                firstRow = False
            Next
            ' Add returns 0 on success. The object is released before the result is checked, so
            ' the error path does not keep it alive. The error text is then read from the Company.
            Dim ret As Integer = pag.Add()
            ComUtils.Release(pag)
            If ret <> 0 Then
                Throw New ApplicationException(CStr(mdlMain.Company.GetLastErrorCode()) & " " & mdlMain.Company.GetLastErrorDescription())
            End If
        Next
    End Sub

    ''' <summary>
    ''' The discount is the residual minus the amount paid. For example, a residual of 100 and a
    ''' payment of 95 give 5, and the result is negative if the payment exceeds the residual.
    ''' </summary>
    Public Shared Function CalcolaImportoSconto(importoResiduoRata As Decimal, importoPagamento As Decimal) As Decimal
        Return importoResiduoRata - importoPagamento
    End Function

    Public Shared Function GetContoBancaByPagamento(codiceModalitaPagamento As String) As String
        ' The result stays "" when the payment method is not found or has no default account.
        GetContoBancaByPagamento = ""
        Dim pagRic As SAPbobsCOM.WizardPaymentMethods = CType(mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oWizardPaymentMethods), SAPbobsCOM.WizardPaymentMethods)
        Try
            If pagRic.GetByKey(codiceModalitaPagamento) Then
                If pagRic.DefaultAccount <> "" Then
                    GetContoBancaByPagamento = Common.Servizi.ServiziHouseBankAccounts.GetByAccount(pagRic.DefaultAccount).GLAccount
                End If
            End If
        Finally
            ' The Finally block releases the COM object even when GetByAccount throws.
            ComUtils.Release(pagRic)
        End Try
    End Function

End Class
