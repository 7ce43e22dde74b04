Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Dashboard.Win.Native.Parameters
Imports DevExpress.Docs
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraGrid
Imports PRINOFEN.Common.Servizi
Imports PRINOFEN.Common.Servizi.ServiziVisualizzatoreDocumentiElettronici
Imports PRINOFEN.Common.Astratte.Composite
Imports PRINOFEN.Common.AppFX
Imports PRINOFEN.Common.AppFX.Utils
Imports PRINOFEN.Common.Servizi.ComunicazioniElettroniche



''' <summary>
''' Shows an electronic document file as HTML in a browser control, with a combo for picking the
''' stylesheet and a side panel for the file's embedded attachments. On load the combo is filled
''' with the stylesheets for the document type and set to the type's default. That selection change
''' raises the combo's EditValueChanged handler, which validates and renders the file, so every
''' render, the first included, starts from the combo. Attachments are read only for electronic
''' invoices; they are held in a list bound to the grid and opened on double click through a
''' temporary file.
''' </summary>
Public Class UscVisualizzaDocumentoElettronico

    Public Sub New(file As String, tipoDocumento As EnTipoDocumento, foglioDiStile As String)
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        _File = file
        _TipoDocumento = tipoDocumento
        _FoglioDiStilePersonalizzato = foglioDiStile

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().


    End Sub
    Private _File As String = String.Empty
    Private _TipoDocumento As EnTipoDocumento
    Private _FoglioDiStilePersonalizzato As String = String.Empty

    ''' <summary>
    ''' Allegati del file opzionali
    ''' </summary>
    Private Allegati As New List(Of DtoAllegato)

    ''' <summary>
    ''' Load only fills the combo; the document itself is rendered by the EditValueChanged handler
    ''' that the default selection raises.
    ''' </summary>
    Private Sub UscVisualizzaDocumentoElettronico_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        PopoFogliDiStile()

    End Sub

    Private Sub PopoFogliDiStile()

        cboFoglioDiStile.Properties.Items.Clear()


        cboFoglioDiStile.Properties.Items.AddRange(GetFoglioDiStile(_TipoDocumento))

        ' Setting the default value raises EditValueChanged, which calls LeggiDocumento, so the
        ' first render happens here.
        cboFoglioDiStile.EditValue = GetFoglioDiStilePredefinito(_TipoDocumento)

    End Sub

    Private Sub btnAnteprimaStampa_Click(sender As Object, e As EventArgs) Handles btnAnteprimaStampa.Click
        WebBrowser1.ShowPrintPreviewDialog()
        Return

    End Sub

    ''' <summary>
    ''' Rebuilds the whole view for the current selection: the attachment list is cleared first so
    ''' that a second stylesheet choice does not add the same attachments again, then the file is
    ''' either rendered with the chosen stylesheet or replaced by an HTML page holding the
    ''' validation message.
    ''' </summary>
    Private Sub LeggiDocumento()
        Allegati.Clear()

        Dim str As Stream
        If (Valida(New String() {_File}, _TipoDocumento, _FoglioDiStilePersonalizzato)) Then
            str = GetXmlFormattato(_File, _TipoDocumento, GetFoglioDiStileSelezionato(), _FoglioDiStilePersonalizzato)

            If _TipoDocumento = EnTipoDocumento.Fattura_Elettronica Then
                PopolaAllegati()
            End If
        Else
            str = New MemoryStream(New Text.UTF8Encoding().GetBytes("<H1>Errore di validazione</H1>" &
                                                                    "<hr>" &
                                                                    MessaggioValidazione))
        End If

        ' Rewinds the stream so the browser reads the document from its first byte.
        str.Position = 0
        WebBrowser1.DocumentStream = str
        ' The same list instance is bound on every call, and the panel is then collapsed or
        ' expanded from its contents.
        gcAllegati.DataSource = Allegati

        MostraNascondiAllegati()
    End Sub

    Private Sub MostraNascondiAllegati()
        If Allegati.Any Then
            SplitContainerControl1.Collapsed = False
        Else
            SplitContainerControl1.Collapsed = True
        End If
    End Sub

    Private Sub cboFoglioDiStile_EditValueChanged(sender As Object, e As EventArgs) Handles cboFoglioDiStile.EditValueChanged

        LeggiDocumento()
    End Sub

    ''' <summary>
    ''' Falls back to the type's default stylesheet when the combo is empty or holds something other
    ''' than an EnFoglioDiStile value.
    ''' </summary>
    Private Function GetFoglioDiStileSelezionato() As EnFoglioDiStile
        Dim ret As EnFoglioDiStile
        If Me.cboFoglioDiStile.EditValue IsNot Nothing AndAlso TypeOf cboFoglioDiStile.EditValue Is EnFoglioDiStile Then
            'foglio di stile selezionato dall'utente
            ret = DirectCast(cboFoglioDiStile.EditValue, EnFoglioDiStile)
        Else
            'foglio di stile associato in automatico al formato passato al costruttore
            ret = GetFoglioDiStilePredefinito(_TipoDocumento)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Tries the readers in a fixed order (1.2, simplified, 1.2.1, simplified 1.0.1, simplified
    ''' 1.0.2); each runs only when every earlier one threw. The last call has no Try, so its
    ''' exception leaves this method. Each dictionary entry becomes one attachment, with the key as
    ''' file name.
    ''' </summary>
    Private Sub PopolaAllegati()

        Dim ex As Boolean = False
        Dim ret As New Dictionary(Of String, Byte())
        Try
            'prova tramite serviziFatturazioneElettronica1dot2
            ret = ServiziFatturazioneElettronica1dot2.GetAllegatiFromXml(_File)
        Catch ex0 As Exception
            ex = True
        End Try

        If ex Then
            ex = False
            Try
                'prova tramite serviziFatturazioneElettronicaSemplificata
                ret = ServiziFatturazioneElettronicaSemplificata.GetAllegatiFromXml(_File)
            Catch ex0 As Exception
                ex = True
            End Try
        End If

        If ex Then
            ex = False
            Try
                'prova tramite serviziFatturazioneElettronica1dot2dot1
                ret = ServiziFatturazioneElettronica1dot2dot1.GetAllegatiFromXml(_File)
            Catch ex0 As Exception
                ex = True
            End Try
        End If

        If ex Then
            ex = False
            Try
                'prova tramite serviziFatturazioneElettronicaSemplificata1dot0dot1
                ret = ServiziFatturazioneElettronicaSemplificata1dot0dot1.GetAllegatiFromXml(_File)
            Catch ex0 As Exception
                ex = True
            End Try
        End If

        If ex Then
            'prova tramite serviziFatturazioneElettronicaSemplificata1dot0dot2
            ret = ServiziFatturazioneElettronicaSemplificata1dot0dot2.GetAllegatiFromXml(_File)
        End If

        ' A reader that succeeds with no attachments leaves ret empty, and nothing is added.
        For Each kvp In ret
            Dim dto As New DtoAllegato
            dto.NomeFile = kvp.Key
            dto.Content = kvp.Value
            Allegati.Add(dto)
        Next

    End Sub

    ''' <summary>
    ''' Writes the attachment's bytes to a new temporary file, passing the extension without its
    ''' leading dot, and opens it with the shell's default program. An Id that is not in the list
    ''' does nothing.
    ''' </summary>
    Private Sub OpenFile(Guid As Guid)
        Dim dto As DtoAllegato = Allegati.FirstOrDefault(Function(aa) aa.Id = Guid)
        If dto IsNot Nothing Then
            dto.NomeFileTemporaneo = FileSystemUtils.CreaFileInCartellaTemporanea(dto.Content, dto.Estensione.TrimStart("."c))
            Process.Start(dto.NomeFileTemporaneo)
        End If
    End Sub

    Private Sub wvAllegati_ItemDoubleClick(sender As Object, e As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewItemDoubleClickEventArgs) Handles wvAllegati.ItemDoubleClick
        ' Group header items carry no data row, so only real items are opened.
        If Not e.ItemInfo.IsGroupItem Then
            Dim dto As DtoAllegato = wvAllegati.GetRow(e.ItemInfo.Row.RowHandle)
            OpenFile(dto.Id)
        End If
    End Sub


    ''' <summary>
    ''' Each instance gets a new Guid, which is how a grid row is matched back to its entry in the
    ''' list.
    ''' </summary>
    Private Class DtoAllegato
        Public Sub New()
            Id = Guid.NewGuid
        End Sub
        Public Property Id As Guid
        Public Property NomeFile As String
        Public Property NomeFileTemporaneo As String
        Public Property Content As Byte()
        ''' <summary>
        ''' Taken from the file name, e.g. "fattura.pdf" gives ".pdf"; a name with no dot gives an
        ''' empty string.
        ''' </summary>
        Public ReadOnly Property Estensione As String
            Get
                Dim fi As New FileInfo(NomeFile)
                Return fi.Extension
            End Get
        End Property
    End Class

    Private Sub UscVisualizzaDocumentoElettronico_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Allegati.Clear()
    End Sub
End Class
