Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>
''' The licence checks of the start (mdlMain.ControllaLicenza, ControllaLicenzaUtente, MessaggioDemo) on a
''' company the DB upgrade has installed the add-on on.
''' </summary>
<Collection("Azienda")>
Public Class LicenzaAvvioTests

    ''' <summary>A new installation runs in its 30-day demo, and in the demo no user needs a seat.</summary>
    <Fact>
    Public Sub NuovaInstallazione_DemoAvvia()
        Avvio.NuovaAzienda("utente")
        Avvio.AggiornaDb()

        Assert.True(CBool(Avvio.Passo("ControllaLicenza")))
        Dim arresta As Boolean = True
        Assert.True(CBool(Avvio.Passo("ControllaLicenzaUtente", arresta)))
        Avvio.Passo("MessaggioDemo")

        Assert.Contains("Add-On Ring versione demo." & vbCrLf & "Giorni rimanenti: 30", Azienda.Uscita.ToString())
    End Sub

    ''' <summary>
    ''' The start is refused, with the reason and "L'Add-On Ring verrà arrestato.", when the installation is not recorded,
    ''' when the demo began more than 30 days ago (the demo is then spent for good), and when the licence key is one the
    ''' licence server refuses.
    ''' </summary>
    <Theory>
    <InlineData("mancante", "Informazioni sull'installazione mancanti.")>
    <InlineData("scaduta", "Periodo demo scaduto.")>
    <InlineData("chiave", "nessuna chiave")>
    Public Sub Licenza_Rifiutata(caso As String, motivo As String)
        Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        Select Case caso
            Case "mancante"
                B1Helper.ExecuteQuery("DELETE FROM ""@BRABENEX_ADDONS""")
            Case "scaduta"
                AddonsDM.UpdateInstallazione("Ring", Common.Servizi.ServiziCrittografia.EncryptDate(Date.Today.AddDays(-31), "<KEYER_KEY>"))
            Case "chiave"
                B1Helper.ExecuteQuery("UPDATE ""@BRABENEX_ADDONS"" SET ""U_ChiaveLicenza"" = 'CHIAVE-1234', ""U_NumeroUtenti"" = 5")
        End Select

        Assert.False(CBool(Avvio.Passo("ControllaLicenza")))

        Dim uscita = Azienda.Uscita.ToString()
        Assert.Contains("Controllo licenza di Ring fallito per il seguente motivo:", uscita)
        Assert.Contains(motivo, uscita)
        Assert.Contains("L'Add-On Ring verrà arrestato.", uscita)
        If caso = "scaduta" Then
            Assert.Equal("", AddonsDM.GetByName("Ring").Installazione.Trim())
            Assert.False(CBool(Avvio.Passo("ControllaLicenza")))
        End If
    End Sub

End Class
