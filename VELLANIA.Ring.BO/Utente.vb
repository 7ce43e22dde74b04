''' <summary>
''' What one user may see: the partner properties, included and excluded partners and the
''' partners they give (BpConsentiti), and the allowed account-grouping codes.
''' </summary>
Public Class Utente
    Public Property Id As Integer
    Public Property IsSuperuser As Boolean
    Public Property AbilitaRestrizioniBp As Boolean
    Public Property IncludiBpNoProprieta As Boolean
    ''' <summary>
    ''' One flag per partner property: slot i stands for QryGroup(i+1).
    ''' </summary>
    Public Property BpProprieta As Boolean() = New Boolean() {}
    Public Property BpInclusi As List(Of String) = New List(Of String)
    Public Property BpEsclusi As List(Of String) = New List(Of String)
    Public Property BpConsentiti As List(Of String) = New List(Of String)
    Public Property AbilitaRestrizioniRaggruppamentoConti As Boolean
    Public Property CodiciRaggruppamentoContiConsentiti As List(Of String) = New List(Of String)

    ''' <summary>
    ''' A superuser sees every partner and account whatever the flags say.
    ''' </summary>
    Public ReadOnly Property RestrizioniBpAttive As Boolean
        Get
            Return AbilitaRestrizioniBp AndAlso Not IsSuperuser
        End Get
    End Property

    Public ReadOnly Property RestrizioniRaggruppamentoContiAttive As Boolean
        Get
            Return AbilitaRestrizioniRaggruppamentoConti AndAlso Not IsSuperuser
        End Get
    End Property

    ''' <summary>
    ''' Every partner when the user's restrictions are off (or a superuser), else only those the settings give.
    ''' </summary>
    Public Function IsBpAutorizzato(codiceBp As String) As Boolean
        Return Not RestrizioniBpAttive OrElse BpConsentiti.Contains(codiceBp)
    End Function

    ''' <summary>
    ''' A copy whose arrays and lists are new, so changing it leaves this user unchanged.
    ''' </summary>
    Public Function ClonaUtente() As Utente
        Dim copia As Utente = DirectCast(MemberwiseClone(), Utente)
        copia.BpProprieta = DirectCast(BpProprieta.Clone(), Boolean())
        copia.BpInclusi = New List(Of String)(BpInclusi)
        copia.BpEsclusi = New List(Of String)(BpEsclusi)
        copia.BpConsentiti = New List(Of String)(BpConsentiti)
        copia.CodiciRaggruppamentoContiConsentiti = New List(Of String)(CodiciRaggruppamentoContiConsentiti)
        Return copia
    End Function
End Class
