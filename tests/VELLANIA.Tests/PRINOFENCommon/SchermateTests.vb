Imports System.IO
Imports System.Windows.Forms
Imports PRINOFEN.Common
Imports Xunit

''' <summary>One short run of each library dialog under Xvfb: opened on data the test makes, one action, closed.</summary>
Public Class SchermateTests

    <Fact>
    Public Sub TraduzioniCampo_Ok_TraduzioniTenute()
        Dim campo As New Core.CampoTraducibile With {.ValoreStandard = "Vite"}
        campo.SetValore("ENG", "Screw")
        Using f As New UI.frmTraduzioniCampo(campo, New ServiziSchermateTests.ServiziLinguaInMemoria)
            f.Show()
            Application.DoEvents()
            f.btnOk.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        Assert.Equal("Screw", campo.Traduzioni("ENG"))
    End Sub

    <Fact>
    Public Sub Note_SalvaEdEsci_NotaDellaCategoriaValidata()
        Dim note As New List(Of Core.Note.Nota(Of ServiziSchermateTests.Categoria))
        Dim categorie = {New UI.Note.frmNote(Of ServiziSchermateTests.TipoOggetto, ServiziSchermateTests.Categoria).CategoriaAutorizzazione With {.Categoria = ServiziSchermateTests.Categoria.Interna}}
        Using f As New UI.Note.frmNote(Of ServiziSchermateTests.TipoOggetto, ServiziSchermateTests.Categoria)(
                ServiziSchermateTests.TipoOggetto.Articolo, note, categorie, New ServiziSchermateTests.ServiziNotaInMemoria, Nothing, New ServiziSchermateTests.ServiziLinguaInMemoria)
            f.Show()
            Application.DoEvents()
            f.nbiSalvaEsci.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        Assert.Equal(ServiziSchermateTests.Categoria.Interna, Assert.Single(note).Categoria)
    End Sub

    <Fact>
    Public Sub ValidatoreXml_Valida_ErroriElencati()
        Dim xml = Path.GetTempFileName()
        File.WriteAllText(xml, "<a><b/></a>")
        Dim xsd = Path.GetTempFileName()
        File.WriteAllText(xsd, "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema""><xs:element name=""a""><xs:complexType/></xs:element></xs:schema>")
        Using f As New UI.Client.frmValidatoreXml
            f.Show()
            f.txtXml.Text = xml
            f.txtXsd.Text = xsd
            f.btnValida.PerformClick()
            Assert.StartsWith("Errore riga 1", CStr(Assert.Single(f.lstErrori.Items.Cast(Of Object))))
        End Using
    End Sub

End Class
