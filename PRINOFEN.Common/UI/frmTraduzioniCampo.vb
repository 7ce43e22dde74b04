' The dialog edits the translations of one translatable field. On load it fills the grid's
' language lookup from the language service and copies the field's Traduzioni pairs into a list of
' DTOs bound to bdsTraduzione. The grid edits that list. On OK, Valida rejects duplicate language
' codes, then DtoToTraduzioni rewrites the field's Traduzioni from the list. Cancel closes without
' touching the field.
Imports PRINOFEN.Common.UI.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Namespace UI

    Public Class frmTraduzioniCampo
        ''' <summary>
        ''' One editable grid row; both properties start as empty strings rather than Nothing.
        ''' </summary>
        Public Class DtoTraduzione
            Public Property CodiceLingua As String = ""
            Public Property Traduzione As String = ""
        End Class

        ''' <summary>
        ''' gvMain_ValidatingEditor cuts any longer translation to this many characters.
        ''' </summary>
        Private Const MAX_LEN_TRADUZIONE As Integer = 1200
        Private _Campo As Core.CampoTraducibile
        Private _SrvLingua As Servizi.ServiziLinguaBase
        Public Sub New(campo As Core.CampoTraducibile, srvLingua As Servizi.ServiziLinguaBase)
            InitializeComponent()
            InizializzaPersistenceBehavior()
            _Campo = campo
            _SrvLingua = srvLingua
        End Sub

        Private Sub InizializzaPersistenceBehavior()
            DevExpressHelper.InitializePersistenceBehavior(Me, BehaviorManager1)
        End Sub

        Private Sub frmCampoTraducibile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            CaricaLingue()
            TraduzioniToDtoAndBind()
        End Sub

        Private Sub CaricaLingue()
            riLingua.DataSource = _SrvLingua.GetAll
        End Sub
        Private Sub TraduzioniToDtoAndBind()
            'lo facciamo a mano perchè così l'ordine è certo.
            Dim lst As New List(Of DtoTraduzione)
            For Each e As KeyValuePair(Of String, String) In _Campo.Traduzioni
                lst.Add(New DtoTraduzione With {
                        .CodiceLingua = e.Key,
                        .Traduzione = e.Value
                    })
            Next
            bdsTraduzione.DataSource = lst
        End Sub


        Private Sub DtoToTraduzioni()
            Dim v As List(Of DtoTraduzione) = bdsTraduzione.DataSource
            ' Clearing and re-adding rebuilds the translations in grid order. Salva runs Valida
            ' first, so duplicate codes never reach Add.
            _Campo.Traduzioni.Clear()
            For Each item As DtoTraduzione In v
                _Campo.Traduzioni.Add(item.CodiceLingua, item.Traduzione)
            Next
        End Sub

        Private Sub Salva()
            ' On failed validation the dialog stays open and the field keeps its old translations.
            If Valida() Then
                DtoToTraduzioni()
                ' With a modal dialog, setting DialogResult closes it and tells the caller the
                ' field was updated.
                DialogResult = DialogResult.OK
            End If
        End Sub

        Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
            Salva()
        End Sub

        Private Function Valida() As Boolean
            Dim v As List(Of DtoTraduzione) = bdsTraduzione.DataSource
            ' The codes are grouped upper-cased, so case does not matter: codes IT, en, it form
            ' one group "IT" with two items, and doppi holds "IT".
            Dim doppi = v.GroupBy(Function(T As DtoTraduzione) T.CodiceLingua.ToUpper).Where(Function(g) g.Count > 1).Select(Function(y) y.Key) 'ritorna key perchè è più semplice controllare il contenuto.
            If doppi.ToList.Any Then
                XtraMessageBox.Show("Inserite lingue duplicate, impossibile continuare.", "Errore di validazione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            Return True
        End Function

        Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
            Close()
        End Sub

        Private Sub gvMain_ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs) Handles gvMain.ValidatingEditor
            'la tabella in db.Net c'è un limite, e comunque SQL restituisce un errore se troppo lungo.
            Dim v As DevExpress.XtraGrid.Views.Base.ColumnView = sender
            If v IsNot Nothing Then
                ' Only the translation column is limited; other columns pass unchanged.
                If v.FocusedColumn.Name = colTraduzione.Name Then
                    Dim s As String = e.Value
                    ' For example, a 1500-character entry is silently cut to its first 1200
                    ' characters, and no error is shown.
                    If s.Length > MAX_LEN_TRADUZIONE Then
                        e.Value = s.Substring(0, MAX_LEN_TRADUZIONE)
                    End If
                End If
            End If

        End Sub
    End Class
End Namespace
