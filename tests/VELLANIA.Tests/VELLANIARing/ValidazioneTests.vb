Imports Xunit

''' <summary>
''' The client's document and journal-entry forms are checked row by row before they are saved
''' (CatchValidazioneDocumento, CatchValidazionePrimaNota, attached by CatchEvents when the form loads).
''' </summary>
<Collection("Azienda")>
Public Class ValidazioneTests

    ''' <summary>
    ''' A row of an A/P invoice flagged as accrual needs its period: the add is refused, with the row and the reason, until
    ''' both dates are there; a leasing contract on a sales invoice is refused.
    ''' </summary>
    <Fact>
    Public Sub Documento_RigheValidatePrimaDelSalvataggio()
        Dim app = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        Dim catcher As New Ring.CatchEvents()
        Try
            Azienda.Sessione("form 141", "set 141 38/U_BRABENEX_RateoRisc/1 Y", "press 141 1")
            Assert.Contains("Riga 1: Data di inizio competenza mancante o non valida." & vbLf & "    cancelled by the add-on", Azienda.Uscita.ToString())

            Dim prima = Azienda.Uscita.ToString().Length
            Azienda.Sessione("set 141 38/U_BRABENEX_RatDataIni/1 20260101", "set 141 38/U_BRABENEX_RatDataFin/1 20261231", "press 141 1", "close 141")
            Dim dopo = Azienda.Uscita.ToString().Substring(prima)
            Assert.Contains("FormDataEvent et_FORM_DATA_ADD", dopo)
            Assert.DoesNotContain("Riga 1:", dopo)
            Assert.DoesNotContain("cancelled by the add-on", dopo)

            Azienda.Sessione("form 133", "set 133 38/U_BRABENEX_ConLeasing/1 CL001", "press 133 1", "close 133")
            Assert.Contains("Riga 1: Il contratto di leasing può essere associato solo a fatture da fornitore e note di credito da fornitore.", Azienda.Uscita.ToString())
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

End Class
