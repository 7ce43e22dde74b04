Namespace Core
''' <summary>
''' Consente di agire sulla versione di un oggetto. Può essere utilizzato sia nel 
''' contesto web che in quello windows, per fornire informazioni sullo stato di revisione
''' e sulle modifiche effettuate su un oggetto.
''' </summary>
''' <remarks></remarks>
Public Class ConcurrencyRowVersion

#Region "Variabili private"

	''' <summary>
	''' Versione originale dell'oggetto.
	''' </summary>
	''' <remarks></remarks>
	Private _OriginalVersion As Integer

	''' <summary>
	''' Versione dell'oggetto.
	''' </summary>
	''' <remarks></remarks>
	Private _Version As Integer

#End Region

#Region "Costruttori"

	''' <summary>
	''' Inizializza l'istanza settando a 1 la versione originale e corrente.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		' Both versions start at 1, so a new object compares as unchanged.
		ResetVersion()
	End Sub

	''' <summary>
	''' Inizializza l'istanza.
	''' </summary>
	''' <param name="version">Versione originale dell'oggetto da controllare.</param>
	''' <remarks></remarks>
	Public Sub New(ByVal version As Integer)
		' Both versions take the given value. While Version equals OriginalVersion, no increment
		' has happened since then.
		_OriginalVersion = version
		_Version = version
	End Sub

#End Region

#Region "Proprietà pubbliche"

	''' <summary>
	''' Restituisce la versione originale dell'oggetto.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks>Il metodo <see cref="ResetVersion">ResetVersion</see> 
	''' consente di settare a 1 la versione originale dell'oggetto.</remarks>
	Public ReadOnly Property OriginalVersion() As Integer
		Get
			Return _OriginalVersion
		End Get
	End Property

	''' <summary>
	''' Restituisce la versione corrente dell'oggetto.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks>Il metodo <see cref="IncrementVersion">IncrementVersion</see> 
	''' consente di incrementare il valore della versione corrente.</remarks>
	Public ReadOnly Property Version() As Integer
		Get
			Return _Version
		End Get
	End Property

#End Region

#Region "Metodi pubblici"

	''' <summary>
	''' Setta a 1 la versione originale e corrente dell'oggetto.
	''' </summary>
	''' <remarks></remarks>
	Public Sub ResetVersion()
		_Version = 1
		_OriginalVersion = 1
	End Sub

	''' <summary>
	''' Trasferisce il valore della versione corrente nella 
	''' versione originale.
	''' </summary>
	''' <remarks></remarks>
	Public Sub ResetOriginalVersion()
		' Example: an object loaded at version 3 and incremented twice has Version 5. After this
		' call, OriginalVersion is also 5.
		_OriginalVersion = Version
	End Sub

	''' <summary>
	''' Incrementa la versione corrente dell'oggetto.
	''' </summary>
	''' <remarks></remarks>
	Public Sub IncrementVersion()
		' There is no upper bound. With Visual Basic's default overflow checking, incrementing at
		' Integer.MaxValue throws OverflowException.
		_Version += 1
	End Sub

#End Region

End Class
End Namespace
