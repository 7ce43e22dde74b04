' Stamps every declaration in the list with the given BP code, validates them one by one and then
' as a set, and saves them through DichiarazioneIntentoBPDM. If the list holds declarations
' without an Id, it loads the business partner through the SAP Business One DI API. It then asks
' the data layer to recalculate consumption once per distinct year of those declarations. A failed
' check throws ValidationException carrying the message the validators left in the shared field.
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Ring.DAL

Friend Class ServiziDichiarazioneIntentoBP

    ''' <summary>
    ''' Holds the last validation failure message. It is shared by all calls, written by the Valida
    ''' overloads and read by Salva right after a failed check.
    ''' </summary>
    Private Shared _MessaggioValidazione As String = ""

    Private Shared Function Valida(ByVal dichiarazioni As IList(Of BO.DichiarazioneIntentoBP)) As Boolean

        'validazione delle singole dichiarazioni
        For Each e In dichiarazioni
            If Not Valida(e) Then
                Return False
            End If
        Next

        'validazione aggregata: impedisco duplicati
        If dichiarazioni.Count <> dichiarazioni.Select(Function(Dic) New With {Key .Anno = Dic.Anno, Key .Numero = Dic.Numero}).Distinct.Count Then
            ' Anonymous types with Key fields compare by value, so Distinct merges entries with
            ' equal Anno and Numero. For example, three entries where two share both values give 3
            ' against 2 and fail.
            _MessaggioValidazione = "Non è possibile specificare più volte la stessa dichiarazione."
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure, so only one message is
    ''' recorded. Anno 0 or negative and an importo of exactly 0 are rejected, while a negative
    ''' importo passes.
    ''' </summary>
    Private Shared Function Valida(ByVal e As BO.DichiarazioneIntentoBP) As Boolean

        If String.IsNullOrWhiteSpace(e.CodiceBp) Then
            _MessaggioValidazione = "Codice BP non specificato."
        ElseIf String.IsNullOrWhiteSpace(e.Numero) Then
            _MessaggioValidazione = "Numero dichiarazione non specificato."
        ElseIf e.Anno < 1 Then
            _MessaggioValidazione = "Anno dichiarazione non specificato."
        ElseIf e.Data = Nothing Then
            ' A Data equal to its type's default value counts as missing.
            _MessaggioValidazione = "Data dichiarazione non specificata."
        ElseIf e.Dati_ImportoFinoAConcorrenza = 0 Then
            _MessaggioValidazione = "Importo non specificato."
        Else
            Return True
        End If

        Return False

    End Function

    Private Shared Sub ImpostaValori(ByVal codiceBP As String, ByVal dichiarazioni As IList(Of BO.DichiarazioneIntentoBP))

        For Each d In dichiarazioni
            d.CodiceBp = codiceBP
        Next

    End Sub

    Public Shared Function GetByCodiceBP(ByVal codiceBP As String) As IList(Of BO.DichiarazioneIntentoBP)
        Return DichiarazioneIntentoBPDM.GetByCodiceBP(codiceBP)
    End Function

    Public Shared Sub Salva(ByVal codiceBP As String, ByVal dichiarazioni As IList(Of BO.DichiarazioneIntentoBP))

        'imposto il codice bp
        ImpostaValori(codiceBP, dichiarazioni)
        'lista dichiarazioni nuove
        Dim nuoveDichiarazioni = dichiarazioni.Where(Function(d) String.IsNullOrWhiteSpace(d.Id))

        If Valida(dichiarazioni) Then

            DichiarazioneIntentoBPDM.Salva(codiceBP, dichiarazioni)

            'aggiorno i dati sul bp solo quando si inserisce una dichiarazione
            If nuoveDichiarazioni.Any Then

                'aggiorna le userfield sul BP
                Dim oBP As SAPbobsCOM.BusinessPartners = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
                Try
                    If oBP.GetByKey(codiceBP) Then

                        ' One recalculation per year: new declarations for 2023, 2023 and 2024
                        ' cause two calls.
                        For Each anno In nuoveDichiarazioni.Select(Function(d) d.Anno).Distinct
                            DichiarazioneIntentoBPDM.RicalcolaConsumo(codiceBP, anno, oBP.CardType)
                        Next anno
                    End If

                Finally
                    ComUtils.Release(oBP)
                End Try

            End If

        Else

            Throw New ValidationException(_MessaggioValidazione)

        End If

    End Sub

End Class
