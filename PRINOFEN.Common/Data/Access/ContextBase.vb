Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Namespace Data.Access
''' <summary>
''' Classe utilizzata per la gestione della stringa di connessione
''' di accesso ai dati.
''' </summary>
Public Class ContextBase

    ''' <summary>
    ''' Imposta la stringa di connessione al database Access.
    ''' </summary>
    ''' <param name="connectionString">Stringa di connessione.</param>
    ''' <remarks></remarks>
    Public Shared Sub Initialize(ByVal connectionString As String)
        ' The value is stored in a Shared field, so one connection string serves the whole
        ' process. It is stored without checks. ProviderHelper.Connect reads it whenever it builds
        ' a new connection, so a later Initialize affects only connections opened afterwards.
        _ConnectionString = connectionString
    End Sub

#Region "Proprietà private"
	''' <summary>
	''' Stringa di connessione al database.
	''' </summary>
	''' <remarks></remarks>
	Private Shared _ConnectionString As String = String.Empty
#End Region

#Region "Proprietà pubbliche"
	''' <summary>
	''' Stringa di connessione al database.
	''' </summary>
	''' <remarks></remarks>
	Public Shared ReadOnly Property ConnectionString() As String
		Get
			Return _ConnectionString
		End Get
	End Property
#End Region


End Class
End Namespace
