Imports System.ComponentModel
Imports PRINOFEN.Common.Core
Imports PRINOFEN.Common.Servizi

Namespace UI.Controlli
''' <summary>
''' User control per l'inserimento di un campo
''' traducibile
''' </summary>
Public Class uscCampoTraducibile
    Implements INotifyPropertyChanged
    Dim _SrvLingua As ServiziLinguaBase

    ''' <summary>
    ''' Inizializza il conntrollo col servizio
    ''' lingua.
    ''' </summary>
    ''' <param name="srvLingua">Servizio lingua</param>
    ''' <remarks>
    ''' In tail modo sarà disponibili le traduzioni
    ''' dell'valore del campo così come la sua scirttura
    ''' precedente. 
    ''' NOTA: è l'utilizzatore che si preoccupa di instanziare
    ''' e fare la load del servizio
    ''' </remarks>
    Public Sub Inizializza(ByVal srvLingua As ServiziLinguaBase)
        ' The caller creates and loads the service; it is only stored here.
        _SrvLingua = srvLingua
    End Sub
    ''' <summary>
    ''' Proprietà che indica il numero massimo di caratteri 
    ''' inseribili nel campo
    ''' </summary>
    ''' <remarks>Maschera il maxlength del control di default</remarks>
    Public Property MaxLength As Int32
        Get
            Return Me.txtCampo.Properties.MaxLength
        End Get
        Set(ByVal value As Int32)
            Me.txtCampo.Properties.MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Posizione iniziale della selezione
    ''' </summary>
    ''' <remarks>Mascherata col valore di default 
    ''' editbox</remarks>
    Public Property SelectionStart As Int32
        Get
            Return txtCampo.SelectionStart
        End Get
        Set(ByVal value As Int32)
            txtCampo.SelectionStart = value
        End Set
    End Property

    ''' <summary>
    ''' Lunghezza della selezione
    ''' </summary>
    ''' <remarks>Mascherata col valore di default 
    ''' editbox</remarks>
    Public Property SelectionLength As Int32
        Get
            Return txtCampo.SelectionLength
        End Get
        Set(ByVal value As Int32)
            txtCampo.SelectionLength = value
        End Set
    End Property


    ''' <summary>
    ''' Ritorna il valore inserito nell'editbox
    ''' col campo traducibile
    ''' </summary>
    ''' <remarks>Mascherata col valore di default 
    ''' editbox</remarks>
    Public Overrides Property Text As String
        Get
            Return txtCampo.Text
        End Get
        Set(value As String)
            txtCampo.Text = value
        End Set
    End Property


    Dim _Campo As CampoTraducibile
    ''' <summary>
    ''' Campo traducibile da visualizzare
    ''' </summary>
    <Bindable(True)>
    Public Property Campo As CampoTraducibile
        Get
            Return _Campo
        End Get
        Set(ByVal value As CampoTraducibile)
            _Campo = value
            ' A Nothing value is stored and the binding source falls back to the bare type.
            If _Campo IsNot Nothing Then
                Me.bdsCampoTraducibile.DataSource = _Campo
            Else
                Me.bdsCampoTraducibile.DataSource = GetType(CampoTraducibile)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Evento di ridimensionamento del controlled
    ''' </summary>
    ''' <remarks>
    ''' L'user control deve essere piatto e non possiamo
    ''' modificargli l'altezza. Pertanto, per ora scorciatoia brutta
    ''' e cattiva forzatura al valore dell'editbox
    ''' </remarks>
    Private Sub uscCampoTraducibile_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Pins the control to the editor's height whatever size the designer or container sets.
        ' The nested Resize this raises finds the height already equal and changes nothing.
        Me.Height = txtCampo.Height
    End Sub

    Private Sub txtCampo_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles txtCampo.ButtonClick
        ' The dialog receives the field and the service as they are. Neither is checked, so
        ' Inizializza and Campo should be set before the button is used.
        Using _Elenco As New frmTraduzioniCampo(Me.Campo, _SrvLingua)
            ' Bound data is told of the change only when the dialog is confirmed.
            If _Elenco.ShowDialog() = DialogResult.OK Then
                NotifyByName("Campo")
            End If
        End Using
    End Sub

#Region "Notifica delle modifiche per il binding"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub NotifyByName(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The binding updates on every property change, so each keystroke in the editor lands in
    ''' ValoreStandard. It reaches here as ItemChanged and is passed on as a change of Campo. Other
    ''' list changes, such as the reset when Campo is replaced, raise nothing.
    ''' </summary>
    Private Sub bdsCampoTraducibile_ListChanged(sender As Object, e As ListChangedEventArgs) Handles bdsCampoTraducibile.ListChanged
        Select Case e.ListChangedType
            Case ListChangedType.ItemChanged
                Me.NotifyByName("Campo")
        End Select
    End Sub

#End Region


End Class
End Namespace
