''' <summary>
''' Holds document-level checks for accrual/deferral competence dates and for leasing contract
''' links. Each check returns False after storing a message in a shared field, which callers read
''' through MessaggioValidazione. The field is not cleared on success, so it only reflects the most
''' recent failure.
''' </summary>
Public Class ServiziDocumento

    Private Shared _MessaggioValidazione As String = ""

    Public Shared ReadOnly Property MessaggioValidazione As String
        Get
            Return ServiziDocumento._MessaggioValidazione
        End Get
    End Property

    ''' <summary>
    ''' Works in three modes. With the rateo flag, both dates are required and must be in order.
    ''' Without it, RingParams decides whether a period may still be given (then both dates or
    ''' neither, in order) or whether any date is refused. For example, flag off, option on and only
    ''' dataInizio set gives "Indicare la data di fine competenza."
    ''' </summary>
    Friend Shared Function ValidaDateCompetenzaRateiRisconti(ByVal rateoRisconto As Boolean, ByVal dataInizio As Date?, ByVal dataFine As Date?) As Boolean

        If rateoRisconto Then
            If dataInizio Is Nothing Then
                ServiziDocumento._MessaggioValidazione = "Data di inizio competenza mancante o non valida."
                ValidaDateCompetenzaRateiRisconti = False
            ElseIf dataFine Is Nothing Then
                ServiziDocumento._MessaggioValidazione = "Data di fine competenza mancante o non valida."
                ValidaDateCompetenzaRateiRisconti = False
            ElseIf dataFine < dataInizio Then
                ' Both dates are non-null here, so the comparison yields a real result; equal
                ' dates are allowed.
                ServiziDocumento._MessaggioValidazione = "La data fine competenza non può essere precedente alla data di inizio."
                ValidaDateCompetenzaRateiRisconti = False
            Else
                ValidaDateCompetenzaRateiRisconti = True
            End If
        Else
            If RingParams.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo Then
                If dataInizio IsNot Nothing And dataFine Is Nothing Then
                    ServiziDocumento._MessaggioValidazione = "Indicare la data di fine competenza."
                    ValidaDateCompetenzaRateiRisconti = False
                ElseIf dataInizio Is Nothing And dataFine IsNot Nothing Then
                    ServiziDocumento._MessaggioValidazione = "Indicare la data di inizio competenza."
                    ValidaDateCompetenzaRateiRisconti = False
                ElseIf (dataInizio IsNot Nothing And dataFine IsNot Nothing) AndAlso dataFine < dataInizio Then
                    ServiziDocumento._MessaggioValidazione = "La data fine competenza non può essere precedente alla data di inizio."
                    ValidaDateCompetenzaRateiRisconti = False
                Else
                    ValidaDateCompetenzaRateiRisconti = True
                End If
            Else
                If dataInizio IsNot Nothing Then
                    ServiziDocumento._MessaggioValidazione = "La data di inizio competenza non può essere indicata."
                    ValidaDateCompetenzaRateiRisconti = False
                ElseIf dataFine IsNot Nothing Then
                    ServiziDocumento._MessaggioValidazione = "La data di fine competenza non può essere indicata."
                    ValidaDateCompetenzaRateiRisconti = False
                Else
                    ValidaDateCompetenzaRateiRisconti = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' A blank contract number always passes. Otherwise the document must be a purchase invoice or
    ''' purchase credit note, and only then is the contract looked up; a ContrattoLeasingSconosciuto
    ''' result means it is not on file.
    ''' </summary>
    Friend Shared Function ValidaContrattoLeasing(ByVal objType As SAPbobsCOM.BoObjectTypes, ByVal numeroContratto As String) As Boolean

        If Not String.IsNullOrWhiteSpace(numeroContratto) Then
            If objType <> SAPbobsCOM.BoObjectTypes.oPurchaseInvoices And objType <> SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes Then
                ServiziDocumento._MessaggioValidazione = "Il contratto di leasing può essere associato solo a fatture da fornitore e note di credito da fornitore."
                ValidaContrattoLeasing = False
            ElseIf TypeOf ServiziContrattoLeasing.GetByKey(numeroContratto) Is BO.ContrattoLeasingSconosciuto Then
                ServiziDocumento._MessaggioValidazione = "Contratto leasing non codificato."
                ValidaContrattoLeasing = False
            Else
                ValidaContrattoLeasing = True
            End If
        Else
            ValidaContrattoLeasing = True
        End If
    End Function

End Class
