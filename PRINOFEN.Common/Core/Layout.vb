' Defines the layout entity. Its constructor gives every property except the two byte arrays a
' default, so a new instance has Id -1, empty strings, visibility None and an empty Figli list. A
' query class follows, along with subclasses whose only step is base construction.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports PRINOFEN.Common.Data.Access
Namespace Core
''' <summary>Rappresenta un layout di qualunque applicazione.</summary>
Public Class Layout
	Public Sub New()
		Id = -1
		Descrizione = String.Empty
		CodiceUtenteCreazione = String.Empty
		Visibilita = Layout.enVisibilita.None
		IDForm = String.Empty
		IDControllo1 = String.Empty
		IDControllo2 = String.Empty

		Figli = New List(Of LayoutFiglio)
	End Sub

	Public Enum enVisibilita
		None = 0
		Pubblica = 1
		Privata = 2
	End Enum


#Region "Proprietà"
	Public Overloads Property Id As Integer
	''' <summary>
	''' Descrizione del layout.
	''' </summary>
	''' <returns></returns>
	Public Overloads Property Descrizione As String

	Public Overloads Property CodiceUtenteCreazione As String

	''' <summary>
	''' The constructor does not set Layout1 and Layout2, so they stay Nothing until assigned.
	''' </summary>
	Public Overridable Property Layout1 As Byte()
	Public Overridable Property Layout2 As Byte()

	Public Overloads Property Visibilita As Layout.enVisibilita
	Public Overloads Property IDForm As String
	Public Overloads Property IDControllo1 As String
	Public Overloads Property IDControllo2 As String

	Public Overridable Property Figli As IList(Of LayoutFiglio)

#End Region

End Class

Public Class LinguaSconosciuta
	Inherits Lingua
	Public Sub New()
		MyBase.New()
	End Sub
End Class

Public Class LayoutQuery
	''' <summary>
	''' Id is nullable, so a new query carries no Id, while its three text filters start as
	''' String.Empty.
	''' </summary>
	Public Id As Integer?
	Public FormID As String = String.Empty
	Public Control1ID As String = String.Empty
	Public CodiceUtente As String = String.Empty
End Class

Public Class ParametriVisualizzatoreImmaginiSconosciuti
	Inherits ParametriVisualizzatoreImmagini
	Public Sub New()
		MyBase.New
	End Sub
End Class

Public Class LayoutSconosciuto
	Inherits Layout
	Public Sub New()
		MyBase.New()
	End Sub
End Class

Public Class AutorizzazioneUtenteGrigliaSconosciuto
	Inherits AutorizzazioneUtenteGriglia
	''' <summary>
	''' The empty body still runs the parameterless base constructor, which Visual Basic calls
	''' implicitly.
	''' </summary>
	Public Sub New()

	End Sub
End Class

End Namespace
