' Runs formal data checks on the business partners referenced by a list of documents and returns
' one anomaly row per failed check. Documents are grouped by partner, and each partner's master
' record is loaded once. Its tax IDs, address, city and the Italy-only ZIP and length rules are
' then checked. For suppliers, the vendor reference of each purchase invoice (18) or credit note
' (19) is also checked. Progress goes out through the shared ClienteControllato event after each
' partner. The COM objects are released in Finally.
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Utils

Public Class ServiziSpesometro

    ''' <summary>
    ''' Dai Documenti passati, genera la lista dei dati anomali sui clienti
    ''' </summary>
    Public Shared Function EseguiControlliFormali(ByVal documenti As IList(Of Documento)) As IList(Of DtoAnomaliaSpesometro)

        Dim l As New List(Of DtoAnomaliaSpesometro)
        Dim oBP As SAPbobsCOM.BusinessPartners
        Dim oDoc As SAPbobsCOM.Documents = Nothing
        Dim tempRow As DtoAnomaliaSpesometro
        oBP = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
        Dim oDocInv As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
        Dim oDocCN As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)
        Try

            ' The group key includes the formatted "code - name" text. Documents with the same
            ' CardCode but different CardName therefore form separate groups, and that partner is
            ' checked more than once.
            Dim byCliente = From Doc In documenti
                            Group By Doc.CardCode, CardName = String.Format("{0} - {1}", Doc.CardCode, Doc.CardName) Into Docs = Group

            ' Count runs the query once here, and the loop below runs it again.
            Dim totaleClienti As Integer = byCliente.Count
            Dim clientiControllati As Integer

            For Each Item In byCliente
                If oBP.GetByKey(Item.CardCode) Then
                    ' A private partner needs AdditionalID and a company needs FederalTaxID. Other
                    ' CompanyPrivate values skip both checks.
                    If oBP.CompanyPrivate = SAPbobsCOM.BoCardCompanyTypes.cPrivate AndAlso String.IsNullOrWhiteSpace(oBP.AdditionalID) Then
                        l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, "Codice fiscale non compilato per BP categoria privato"))
                    End If
                    If oBP.CompanyPrivate = SAPbobsCOM.BoCardCompanyTypes.cCompany AndAlso String.IsNullOrWhiteSpace(oBP.FederalTaxID) Then
                        l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, "Partita IVA non compilata per BP categoria società"))
                    End If
                    If String.IsNullOrWhiteSpace(oBP.Address) Then
                        l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, "Indirizzo fatturazione non compilato"))
                    End If
                    ' The 60-character limit is checked separately from the empty check above, so
                    ' one address can raise both rows.
                    If oBP.Address.Length > 60 Then
                        l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, String.Format("Indirizzo fatturazione '{0}' più lungo di 60 caratteri", oBP.Address)))
                    End If
                    If String.IsNullOrWhiteSpace(oBP.City) Then
                        l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, "Città fatturazione non compilata"))
                    End If
                    If oBP.Country = Servizi.Context.NazioneItalia Then
                        ' The ZIP must be exactly 5 characters. Example: "1234" or an empty value
                        ' adds one row.
                        If String.IsNullOrWhiteSpace(oBP.ZipCode) OrElse oBP.ZipCode.Length <> 5 Then
                            l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, "CAP fatturazione errato o non compilato"))
                        End If
                        ' For a company with a non-empty FederalTaxID, only a length of 13 passes.
                        If oBP.CompanyPrivate = SAPbobsCOM.BoCardCompanyTypes.cCompany And Not String.IsNullOrEmpty(oBP.FederalTaxID) And oBP.FederalTaxID.Length <> 13 Then
                            l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, String.Format("Lunghezza partita IVA '{0}' errata per BP categoria società", oBP.FederalTaxID)))
                        End If
                        ' This check applies to any partner category, even though the message says
                        ' private. Only lengths 11 and 16 pass.
                        If Not String.IsNullOrEmpty(oBP.AdditionalID) AndAlso (oBP.AdditionalID.Length <> 11 And oBP.AdditionalID.Length <> 16) Then
                            l.Add(New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName, String.Format("Lunghezza codice fiscale '{0}' errata per BP categoria privato", oBP.AdditionalID)))
                        End If
                    End If
                    ' Document checks run only for suppliers, and only on object types 18 and 19.
                    ' Other types are skipped.
                    If oBP.CardType = SAPbobsCOM.BoCardTypes.cSupplier Then
                        For Each Doc In Item.Docs
                            Select Case Doc.ObjectType
                                Case 18, 19
                                    ' oDoc points to one of the two document objects created
                                    ' above, so each document type reuses its object across all
                                    ' documents.
                                    Select Case Doc.ObjectType
                                        Case 18
                                            oDoc = oDocInv
                                        Case 19
                                            oDoc = oDocCN
                                    End Select

                                    ' Documents that cannot be loaded are skipped without a row. A
                                    ' row is added only when NumAtCard is longer than 20
                                    ' characters, and it carries the document details.
                                    If oDoc.GetByKey(Doc.DocEntry) AndAlso oDoc.NumAtCard.Length > 20 Then
                                        tempRow = New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName)
                                        tempRow.DocEntry = oDoc.DocEntry
                                        tempRow.ObjectType = Doc.ObjectType
                                        tempRow.DocNum = Doc.DocNum
                                        tempRow.DocDate = oDoc.DocDate
                                        tempRow.Anomalia = String.Format("Cod. rif. fornitore '{0}' più lungo di 20 caratteri", oDoc.NumAtCard)
                                        l.Add(tempRow)
                                    End If
                            End Select

                        Next
                    End If
                Else
                    ' An unknown partner gets a single row and none of the other checks.
                    tempRow = New DtoAnomaliaSpesometro(Item.CardCode, Item.CardName)
                    tempRow.Anomalia = "BP non codificato"
                    l.Add(tempRow)
                End If
                clientiControllati += 1
                ' Example: with 3 groups, the event fires with (1,3), (2,3) and (3,3).
                RaiseEvent ClienteControllato(clientiControllati, totaleClienti)
            Next
            Return l
        Finally
            ' The release runs even when a check throws.
            ComUtils.Release(oBP)
            ComUtils.Release(oDoc)
            ComUtils.Release(oDocInv)
            ComUtils.Release(oDocCN)
        End Try

    End Function

    ''' <summary>
    ''' Raised once per partner group: progress is how many groups are done, and conteggioClienti is
    ''' the total.
    ''' </summary>
    Public Shared Event ClienteControllato(ByVal progress As Integer, ByVal conteggioClienti As Integer)

End Class
