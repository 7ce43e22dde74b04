Imports VELLANIA.Ring.BO

''' <summary>
''' The user seats of the licence: the users a seat is assigned to, no more than the installation's
''' NumeroUtenti.
''' </summary>
Public Class ServiziLicenzaUtente

    Private Shared _ErroreLicenza As String = ""

    Public Shared ReadOnly Property ErroreLicenza As String
        Get
            Return _ErroreLicenza
        End Get
    End Property

    ''' <summary>
    ''' True when the logged-in user has a seat and no more seats are assigned than bought. The seats come with the
    ''' licence key: in the demo period the installation's check (ServiziLicenza, run before this one) is the only one.
    ''' </summary>
    Public Shared Function ControllaLicenza() As Boolean
        _ErroreLicenza = ""
        If ServiziLicenza.Demo Then Return True
        Dim licenze As IList(Of LicenzaUtente) = GetAll()
        Dim numeroUtenti As Integer = Common.DAL.AddonsDM.GetByName(ServiziInstallInfo.NOME_ADDON).NumeroUtenti
        If licenze.Count > numeroUtenti Then
            _ErroreLicenza = String.Format("Le licenze assegnate ({0}) superano quelle acquistate ({1}).", licenze.Count, numeroUtenti)
            Return False
        End If
        Dim utente As String = Context.Company.UserName
        If Not licenze.Any(Function(l) String.Equals(l.CodiceUtente, utente, StringComparison.OrdinalIgnoreCase)) Then
            _ErroreLicenza = String.Format("All'utente {0} non è assegnata una licenza.", utente)
            Return False
        End If
        Return True
    End Function

    Public Shared Function GetAll() As IList(Of LicenzaUtente)
        Return DAL.LicenzaUtenteDM.GetAll()
    End Function

    Public Shared Sub Salva(licenze As IList(Of LicenzaUtente))
        DAL.LicenzaUtenteDM.Salva(licenze)
    End Sub

End Class
