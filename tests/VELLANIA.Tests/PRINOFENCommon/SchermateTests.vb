Imports System.IO
Imports System.Windows.Forms
Imports PRINOFEN.Common
Imports Xunit

''' <summary>One short run of each library dialog under Xvfb: opened on data the test makes, one action, closed. The CSV window
''' listens to ServiziCsv's shared error event while it is open, so these runs and the services' tests don't run side by side.</summary>
<Collection("Schermate")>
Public Class SchermateTests

    <Fact>
    Public Sub TraduzioniCampo_Ok_TraduzioniTenute()
        ' The field has a standard value and one English translation. The dialog edits this object
        ' directly, so the translation is read back from campo after OK.
        Dim campo As New Core.CampoTraducibile With {.ValoreStandard = "Vite"}
        campo.SetValore("ENG", "Screw")
        Using f As New UI.frmTraduzioniCampo(campo, New ServiziSchermateTests.ServiziLinguaInMemoria)
            f.Show()
            ' DoEvents lets the form finish loading and showing before the button is pressed.
            Application.DoEvents()
            f.btnOk.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        ' This is checked after the Using has disposed the form: the translation stays on the
        ' field, not in the dialog.
        Assert.Equal("Screw", campo.Traduzioni("ENG"))
    End Sub

    <Fact>
    Public Sub Note_SalvaEdEsci_NotaDellaCategoriaValidata()
        ' The list starts empty. The dialog adds to this same list, which must then hold exactly
        ' one note.
        Dim note As New List(Of Core.Note.Nota(Of ServiziSchermateTests.Categoria))
        ' Interna is the only category handed to the dialog, so the saved note is expected to have
        ' it.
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

    ''' <summary>Runs an action that ends in a message box and closes the box, as the user who reads it.</summary>
    Private Shared Sub ChiudendoIlMessaggio(azione As Action)
        ' A Windows Forms timer ticks on the UI thread, and a message box runs its own message
        ' loop, so Tick fires while azione waits in the box. Every 100 ms the handler closes the
        ' first open form whose type name is MessageBoxForm. The Using disposes the timer once
        ' azione returns.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(m) m.GetType().Name = "MessageBoxForm")?.Close()
            t.Start()
            azione()
        End Using
    End Sub

    <Fact>
    Public Sub Csv_ConfermaSelezione_RigaSceltaRestituita()
        ' The file has two semicolon-separated rows, one with a decimal comma; the test selects
        ' the second.
        Dim file = ServiziSchermateTests.ScriviCsv(ServiziSchermateTests.CartellaWindows(), "1;Rossi Srl;1234,50" & vbCrLf & "2;Bianchi Spa;10" & vbCrLf)
        Using f As New UI.Csv.frmCsv("Fatture", file, ServiziSchermateTests.CartellaWindows(), "fatture", True, UI.Csv.frmCsv.EnModalitaSelezione.RigaMultipla)
            f.Show()
            Application.DoEvents()
            ' Row handle 1 is the second row, Bianchi Spa.
            f.gvCsv.SelectRow(1)
            f.bbiConfermaSelezione.PerformClick()
            ' The confirmed row comes back keyed by the column name Ragione sociale. Confirming
            ' also hides the window without disposing it.
            Assert.Equal("Bianchi Spa", Assert.Single(f.RigheSelezionate)("Ragione sociale"))
            Assert.False(f.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub VisualizzaImmagini_Stampa_ImmagineDelFileAllaStampaEFinestraChiusa()
        Dim png = Path.GetTempFileName() & ".png"
        ' The image is a blank 40×20 PNG, so the size the Print event reports can be checked.
        Using b As New Drawing.Bitmap(40, 20)
            b.Save(png, Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim stampate As New List(Of String)
        Dim immagine As New UI.Utils.VisualizzaImmagini.Immagine With {.FileImmagine = png, .AbilitaStampa = True}
        ' Not in a Using: printing closes the window, and a window shown without ShowDialog is disposed when it closes.
        Dim f As New UI.Utils.frmVisualizzaImmagini({immagine})
        ' Print hands over the image and its file. The handler records both so they can be checked
        ' after the window is gone.
        AddHandler f.Print, Sub(img, file, alternativo) stampate.Add(file & " " & img.Width & "x" & img.Height)
        f.Show()
        Application.DoEvents()
        ' The tab is titled with the file name, without its extension.
        Assert.Equal(Path.GetFileNameWithoutExtension(png), f.XtraTabPage1.Text)
        f.UscVisualizzaImmagine1.bbiStampa.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Equal(png & " 40x20", Assert.Single(stampate))
    End Sub

    ''' <summary>Layouts kept in memory, as a host application hands its own service to the layout control.</summary>
    Private Class ServiziLayoutInMemoria
        Inherits Servizi.ServiziLayoutBase
        Public ReadOnly Layouts As New List(Of Core.Layout)
        ''' <summary>
        ''' This filters by form only and ignores the user code, so any user sees every layout of
        ''' the form.
        ''' </summary>
        Public Overrides Function GetByFormID(formID As String, codUte As String) As IList(Of Core.Layout)
            Return Layouts.Where(Function(l) l.IDForm = formID).ToList()
        End Function
        Public Overrides Sub Salva(lay As Core.Layout)
            ' Valida comes from ServiziLayoutBase. A layout it refuses throws ValidationException
            ' with _MessaggioValidazione and is not stored.
            If Not Valida(lay) Then Throw New System.ComponentModel.DataAnnotations.ValidationException(_MessaggioValidazione)
            ' Ids start at 1 in insertion order, so the first layout a test saves gets Id 1. That
            ' is the value Layout_Scelto_ApplicatoAllaGriglia sets in the lookup.
            lay.Id = Layouts.Count + 1
            Layouts.Add(lay)
        End Sub
        ''' <summary>
        ''' Update, delete and set-default do nothing. GetDefault returns a LayoutSconosciuto, so no
        ''' stored layout counts as a default.
        ''' </summary>
        Public Overrides Sub Aggiorna(lay As Core.Layout)
        End Sub
        Public Overrides Sub Elimina(lay As Core.Layout)
        End Sub
        Public Overrides Sub SetDefault(codUtente As String, ByRef lay As Core.Layout)
        End Sub
        Public Overrides Function GetDefault(codUtente As String, idForm As String, idControllo1 As String) As Core.Layout
            Return New Core.LayoutSconosciuto
        End Function
    End Class

    <Fact>
    Public Sub Layout_Scelto_ApplicatoAllaGriglia()
        Dim righe As New DataTable
        righe.Columns.Add("Articolo")
        righe.Columns.Add("Importo", GetType(Decimal))
        righe.Rows.Add("Viti", 10D)
        ' The Tags name the grid and its view. The saved layout records the grid's Tag, and a grid
        ' without a Tag is skipped on save.
        Dim grid As New DevExpress.XtraGrid.GridControl With {.Tag = "gcRighe"}
        Dim gv As New DevExpress.XtraGrid.Views.Grid.GridView(grid) With {.Tag = "gvRighe"}
        grid.MainView = gv
        grid.ViewCollection.Add(gv)
        grid.DataSource = righe
        ' Width 200 is captured in the named layout and then changed to 75, so only applying the
        ' layout brings it back to 200.
        gv.Columns("Importo").Width = 200
        Dim srv As New ServiziLayoutInMemoria
        srv.Salva(New UI.Utils.DXLayoutHelperDB(srv, "U1").GetLayout(UI.Utils.DXLayoutHelperDB.enTipoLayout.ConNome, "frmOrdini", grid, "U1", "Importi larghi"))
        gv.Columns("Importo").Width = 75
        Using f As New Form With {.Tag = "frmOrdini"}
            Dim usc As New UI.Controlli.uscLayout With {.Dock = DockStyle.Top}
            f.Controls.Add(grid)
            f.Controls.Add(usc)
            usc.Initialize(f, grid, srv, "U1")
            f.Show()
            Application.DoEvents()
            ' Choosing Id 1 in the lookup, which is the layout saved above, applies it to the
            ' grid.
            usc.Lke.EditValue = 1
            Assert.Equal(200, gv.Columns("Importo").Width)
        End Using
    End Sub

    ''' <summary>A tree list with the Tag given and one column, "Conto", captioned as given.</summary>
    Private Shared Function TreeListConConto(tag As String, caption As String) As DevExpress.XtraTreeList.TreeList
        Dim tree As New DevExpress.XtraTreeList.TreeList With {.Tag = tag}
        tree.Columns.Add(New DevExpress.XtraTreeList.Columns.TreeListColumn With {.FieldName = "Conto", .Caption = caption})
        Return tree
    End Function

    <Fact>
    Public Sub Layout_CaricaConPivotSenzaTag_LayoutDellaTreeListApplicato()
        Dim srv As New ServiziLayoutInMemoria
        ' The layout is taken with the caption Conto mastro and the caption is then reset, so the
        ' check shows that Carica restores it.
        Dim tree = TreeListConConto("trlConti", "Conto mastro")
        srv.Salva(New UI.Utils.DXLayoutHelperDB(srv, "U1").GetLayout(UI.Utils.DXLayoutHelperDB.enTipoLayout.Ultimo, "frmConti", tree, "U1", ""))
        tree.Columns(0).Caption = "Conto"
        Using f As New Form With {.Tag = "frmConti"}
            ' A pivot grid with no Tag sits on the same form. Loading still reaches the tagged
            ' tree list added after it.
            f.Controls.Add(New DevExpress.XtraPivotGrid.PivotGridControl)
            f.Controls.Add(tree)
            Call New UI.Utils.DXLayoutHelperDB(srv, "U1").Carica(f)
        End Using
        Assert.Equal("Conto mastro", tree.Columns(0).Caption)
    End Sub

    <Fact>
    Public Sub Layout_CaricaConTreeListSenzaTag_LayoutDellaTreeListApplicato()
        Dim srv As New ServiziLayoutInMemoria
        Dim tree = TreeListConConto("trlConti", "Conto mastro")
        srv.Salva(New UI.Utils.DXLayoutHelperDB(srv, "U1").GetLayout(UI.Utils.DXLayoutHelperDB.enTipoLayout.Ultimo, "frmConti", tree, "U1", ""))
        tree.Columns(0).Caption = "Conto"
        Using f As New Form With {.Tag = "frmConti"}
            ' This second tree list has the same column but no Tag. The saved layout is applied
            ' only to the tree tagged trlConti.
            f.Controls.Add(TreeListConConto(Nothing, "Conto"))
            f.Controls.Add(tree)
            Call New UI.Utils.DXLayoutHelperDB(srv, "U1").Carica(f)
        End Using
        Assert.Equal("Conto mastro", tree.Columns(0).Caption)
    End Sub

    <Fact>
    Public Sub Layout_SalvaConGrigliaSenzaTag_SalvatoSoloIlLayoutDellaGrigliaConTag()
        Dim srv As New ServiziLayoutInMemoria
        Using f As New Form With {.Tag = "frmOrdini"}
            ' One grid has no Tag and one is tagged gcRighe; both views are tagged gvRighe.
            For Each tag In {Nothing, "gcRighe"}
                Dim grid As New DevExpress.XtraGrid.GridControl With {.Tag = tag}
                Dim gv As New DevExpress.XtraGrid.Views.Grid.GridView(grid) With {.Tag = "gvRighe"}
                grid.MainView = gv
                grid.ViewCollection.Add(gv)
                f.Controls.Add(grid)
            Next
            Call New UI.Utils.DXLayoutHelperDB(srv, "U1").Salva(f)
        End Using
        ' Exactly one layout is stored, and it belongs to the tagged grid.
        Assert.Equal("gcRighe", Assert.Single(srv.Layouts).IDControllo1)
    End Sub

    <Fact>
    Public Sub VisualizzatoreDocElettronici_Visualizza_AllegatiDellaFatturaElencati()
        Dim xml = Path.GetTempFileName() & ".xml"
        File.WriteAllBytes(xml, ServiziSchermateTests.FatturaPA("TD01"))
        Using f As New UI.Client.frmVisualizzatoreDocElettronici
            f.Show()
            f.txtFile.Text = xml
            f.btnApri.PerformClick()
            Application.DoEvents()
            Dim usc = CType(Assert.Single(f.pnlDocumento.Controls.Cast(Of Control)), UscVisualizzaDocumentoElettronico)
            ' The first row of the attachments grid is the file carried by the invoice that
            ' FatturaPA builds.
            Assert.Equal("ddt.txt", usc.wvAllegati.GetRowCellValue(0, "NomeFile"))
            ' With an attachment present, the split panel that shows it is open, not collapsed.
            Assert.False(usc.SplitContainerControl1.Collapsed)
        End Using
    End Sub

    <Fact>
    Public Sub RimozioneFirmeCAdES_RimuoviFirme_ContenutoScrittoAccanto()
        Dim cartella = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        Dim p7m = Path.Combine(cartella, "fattura.xml.p7m")
        ' This builds a CMS signed-data envelope with no signers, with the invoice bytes
        ' encapsulated (True), and saves it as a .p7m.
        Dim firmato = New Org.BouncyCastle.Cms.CmsSignedDataGenerator().Generate(New Org.BouncyCastle.Cms.CmsProcessableByteArray(ServiziSchermateTests.FatturaPA("TD01")), True)
        File.WriteAllBytes(p7m, firmato.GetEncoded())
        Using f As New UI.Client.frmRimozioneFirmeCAdES
            f.Show()
            f.txtFiles.Text = p7m
            ' Removing the signatures ends in a message box. ChiudendoIlMessaggio closes it so
            ' that PerformClick returns.
            ChiudendoIlMessaggio(Sub() f.btnSbusta.PerformClick())
        End Using
        ' The content is written next to the .p7m, under its name without .p7m, and equals the
        ' invoice byte for byte.
        Assert.Equal(ServiziSchermateTests.FatturaPA("TD01"), File.ReadAllBytes(Path.Combine(cartella, "fattura.xml")))
    End Sub

End Class
