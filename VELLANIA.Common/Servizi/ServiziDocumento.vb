Imports System.Collections.Generic
Imports System.Linq

Namespace Servizi

	''' <summary>
	''' Document helpers: draft-to-document conversion, type codes and descriptions, and mapping
	''' from visual row positions to line indexes.
	''' </summary>
	Public Class ServiziDocumento

		''' <summary>
		''' Esegue i corretti passaggi di salvataggio o aggiornamento bozza per la trasformazione in effettivo dei documenti.
		''' </summary>
		''' <returns>DocEntry del documento effettivo creato a partire dalla bozza</returns>
		Public Shared Function TrasformaBozzaInEffettivo(ByVal draftEntry As Integer) As Integer
			' The draft is loaded first so that a missing DocEntry fails with its own message
			' instead of a save error.
			Dim draft As SAPbobsCOM.Documents = CType(AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oDrafts), SAPbobsCOM.Documents)
			If Not draft.GetByKey(draftEntry) Then
				Throw New ApplicationException("Bozza non trovata. (DocEntry: " & draftEntry.ToString & ").")
			End If

			' Effettua il salvataggio del documento (in aggiornamento di una bozza)
			If draft.SaveDraftToDocument() = 0 Then
				' GetNewObjectKey holds the key of the last added object, so it has to be read
				' straight after the save, before any other DI call.
				Return CInt(AddOn.Company.GetNewObjectKey())
			Else
				' The error code and description must also be read right after the failure, before
				' another DI call replaces them.
				Throw New ApplicationException("Errore in creazione documento definitivo da bozza: " & AddOn.Company.GetLastErrorCode() & " " & AddOn.Company.GetLastErrorDescription())
			End If
		End Function

		Public Shared Function GetDescrizioneTipoDocumento(ByVal objType As String) As String
			Return GetDescrizioneTipoDocumento(CastStringToObjectType(objType))
		End Function

		''' <summary>
		''' Only the seven types listed have a description; any other type, including the payment
		''' types that GetCodiceTipoDocumento handles, throws NotImplementedException.
		''' </summary>
		Public Shared Function GetDescrizioneTipoDocumento(ByVal objType As SAPbobsCOM.BoObjectTypes) As String
			Select Case objType
				Case SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
					Return "Fattura da fornitore"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
					Return "Nota di credito da fornitore"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseDownPayments
					Return "Fattura anticipo fornitore"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes
					Return "Entrata merci"
				Case SAPbobsCOM.BoObjectTypes.oCreditNotes
					Return "Nota di credito vendita"
				Case SAPbobsCOM.BoObjectTypes.oJournalEntries
					Return "Prima nota"
				Case SAPbobsCOM.BoObjectTypes.oInvoices
					Return "Fattura di vendita"
				Case Else
					Throw New NotImplementedException("Tipo documento " & CInt(objType).ToString & " non ancora gestito.")
			End Select
		End Function

		Public Shared Function GetCodiceTipoDocumento(ByVal objType As String) As String
			Return GetCodiceTipoDocumento(CastStringToObjectType(objType))
		End Function

		''' <summary>
		''' Enum.TryParse accepts both member names and numeric strings, including numbers with no
		''' named member such as "-3"; anything else throws ApplicationException.
		''' </summary>
		Public Shared Function CastStringToObjectType(ByVal objType As String) As SAPbobsCOM.BoObjectTypes
			Dim tmpObjectType As SAPbobsCOM.BoObjectTypes
			If Not [Enum].TryParse(objType, tmpObjectType) Then
				Throw New ApplicationException(String.Format("Cast di '{0}' su tipo oggetto non riuscito.", objType))
			End If
			Return tmpObjectType
		End Function

		''' <summary>
		''' Never throws: unmapped types fall back to their numeric value as text. Codes are not
		''' unique, since purchase and sales down payments both give "AC".
		''' </summary>
		Public Shared Function GetCodiceTipoDocumento(ByVal objType As SAPbobsCOM.BoObjectTypes) As String
			Select Case objType
				Case SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
					Return "FF"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
					Return "NF"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseDownPayments
					Return "AC"
				Case SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes
					' Gives the same numeric text as the Case Else branch.
					Return CInt(objType).ToString
				Case SAPbobsCOM.BoObjectTypes.oCreditNotes
					Return "NC"
				Case SAPbobsCOM.BoObjectTypes.oInvoices
					Return "FC"
				Case SAPbobsCOM.BoObjectTypes.oJournalEntries
					Return "PN"
				' -3 and -2 have no named member; they are reached through numeric strings
				' accepted by CastStringToObjectType.
				Case CType(-3, SAPbobsCOM.BoObjectTypes)
					Return "SC"
				Case SAPbobsCOM.BoObjectTypes.oIncomingPayments
					Return "PE"
				Case SAPbobsCOM.BoObjectTypes.oDownPayments
					Return "AC"
				Case CType(-2, SAPbobsCOM.BoObjectTypes)
					Return "SI"
				Case SAPbobsCOM.BoObjectTypes.oVendorPayments
					Return "PU"
				Case Else
					Return CInt(objType).ToString
			End Select
		End Function

		''' <remarks>
		''' Questa funzione avrebbe dovuto restituire la vera riga posizionata a "linePosition".
		''' In realtà questa è un'approssimazione della posizione di riga di un documento.
		''' Il problema è che i commenti e le righe del documento viaggiano su due liste diverse, e non scorrono in sincronia.
		''' Ogni riga ha un'informazione aggiuntiva:  specialCol.GetLineData(n).AfterLineNumber , che è la posizione della riga
		''' in mezzo ad una riga del documento.
		''' La posizione nottata oltre le righe del documento è invece contrassegnata da un semaforo -1:
		''' e.g.     rigaDoc  - commento - commento - -1 - rigaFinale - rigaFinale
		'''          rigaDoc  - commento - commento -  2 - commento -   rigaFinale
		''' Quindi, l'implementazione worst-case-scenario consiste nel mettere tutto in lista, e ridefinire una posizione.
		''' </remarks>
		Public Shared Function GetDocLineIndex(ByVal doc As SAPbobsCOM.Documents, ByVal linePosition As Integer) As Integer
			' linePosition is 1-based. With no text lines, or on a service document, the position
			' maps straight to the index: position 3 gives index 2.
			If doc.SpecialLines.Count = 0 Or doc.DocType = SAPbobsCOM.BoDocumentTypes.dDocument_Service Then
				Return linePosition - 1
			End If

			'Prepara la collezione di righe nella forma di indici di merge testi/righe
			Dim listaRighe As New List(Of RigaDocMerge)

			' Real rows get Ordine 0, so they sort before text rows that have the same
			' DocLineIndex.
			For k = 0 To doc.Lines.Count - 1
				listaRighe.Add(New RigaDocMerge With {.TipoRiga = "A", .DocLineIndex = k, .Ordine = 0})
			Next

			For k = 0 To doc.SpecialLines.Count - 1
				doc.SpecialLines.SetCurrentLine(k)
				' Blank texts are skipped, so they do not count as positions.
				If String.IsNullOrWhiteSpace(doc.SpecialLines.LineText) Then
					Continue For
				End If

				If (doc.SpecialLines.AfterLineNumber = -1) Then
					listaRighe.Add(New RigaDocMerge With {.TipoRiga = "T", .DocLineIndex = -1, .Ordine = doc.SpecialLines.OrderNumber})
				Else
					listaRighe.Add(New RigaDocMerge With {.TipoRiga = "T", .DocLineIndex = doc.SpecialLines.AfterLineNumber, .Ordine = doc.SpecialLines.OrderNumber})
				End If
			Next

			'Ordina le righe nella stessa maniera in cui appaiono nel documento
			listaRighe = (From R As RigaDocMerge In listaRighe Order By R.DocLineIndex, R.Ordine).ToList

			' linePosition must be between 1 and the number of merged entries, otherwise List
			' indexing throws ArgumentOutOfRangeException.
			Dim result As RigaDocMerge = listaRighe(linePosition - 1)
			Select Case result.TipoRiga
				Case "A"
					Return result.DocLineIndex
				Case Else
					' -1 means the position falls on a text row, not on a document line.
					Return -1
			End Select
		End Function

		Private Class RigaDocMerge
			Property TipoRiga As String
			Property DocLineIndex As Integer
			Property Ordine As Integer
		End Class

	End Class

End Namespace
