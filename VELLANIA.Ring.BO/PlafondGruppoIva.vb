' Pairs a Codice with a Descrizione; both start as empty strings, so a new instance never returns
' Nothing for either.
Imports System.Xml.Serialization
Imports System

Public Class PlafondGruppoIva

    Private _Codice As String = ""
    Private _Descrizione As String = ""

    ''' <summary>
    ''' This is the only constructor, so every instance starts empty and is filled through the
    ''' properties.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property Codice() As String
        Get
            Return Me._Codice
        End Get
        Set(ByVal value As String)
            Me._Codice = value
        End Set
    End Property

    Public Property Descrizione() As String
        Get
            Return Me._Descrizione
        End Get
        Set(ByVal value As String)
            Me._Descrizione = value
        End Set
    End Property

End Class
