Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi
Imports Xunit

''' <summary>The installation's licence check: a licence key goes to the licence server (its stand-in refuses every key).</summary>
<Collection("Azienda")>
Public Class LicenzaTests

    ''' <summary>
    ''' An installation with a key, whose demo would still run: the key is checked and refused, so the add-on does not
    ''' start, stays a demo with no days left, and says why; the installation record is left as it was.
    ''' </summary>
    <Fact>
    Public Sub ControllaLicenza_ConChiave_Rifiutata()
        Azienda.Nuova()
        Dim cifratura = "chiave di cifratura"
        Dim installazione = ServiziCrittografia.EncryptDate(Date.Today, cifratura)
        Azienda.Esegui("CREATE TABLE ""@BRABENEX_ADDONS"" (""Code"" NVARCHAR(50), ""Name"" NVARCHAR(100), ""U_Nome"" NVARCHAR(50), ""U_VersioneDb"" INT, " &
                       """U_Installazione"" NVARCHAR(254), ""U_ChiaveLicenza"" NTEXT, ""U_NumeroUtenti"" INT, ""U_ChiaveLicenzaAPI"" NTEXT)")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_ADDONS"" VALUES ('1', '1', 'Ring', 1006, '" & installazione & "', 'CHIAVE-1234', 5, '')")

        Assert.False(ServiziLicenza.ControllaLicenza("Ring", cifratura, 30, "INST-1", "SYS-1"))

        Assert.True(ServiziLicenza.Demo)
        Assert.Equal(0, ServiziLicenza.GiorniRimanenti)
        Assert.StartsWith("Controllo licenza di Ring fallito per il seguente motivo:" & Environment.NewLine, ServiziLicenza.ErroreLicenza)
        Assert.Contains("nessuna chiave", ServiziLicenza.ErroreLicenza)
        Assert.Equal(installazione, AddonsDM.GetByName("Ring").Installazione)
    End Sub

End Class
