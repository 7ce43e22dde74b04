' Holds one attachment record as plain properties: an object type and entry pair, a progressive
' number, a description, a full file name and an attribute code. String fields start as empty
' strings and integers as zero, so a new instance never returns Nothing for any property. Clona
' gives callers a copy they can edit without touching the original.
Imports System.Xml.Serialization
Imports System

Public Class DocArcAllegato
    Private _ObjectType As String = ""
    Private _DocEntry As Integer
    Private _DocProg As Integer
    Private _Descrizione As String = ""
    Private _NomeCompletoFile As String = ""
    Private _CodiceAttributo As String = ""
#Region "Proprieta"

    Public Property ObjectType() As String
        Get
            Return Me._ObjectType
        End Get
        Set(ByVal value As String)
            Me._ObjectType = value
        End Set
    End Property

    Public Property DocEntry() As Integer
        Get
            Return Me._DocEntry
        End Get
        Set(ByVal value As Integer)
            Me._DocEntry = value
        End Set
    End Property

    Public Property DocProg() As Integer
        Get
            Return Me._DocProg
        End Get
        Set(ByVal value As Integer)
            Me._DocProg = value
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

    Public Property NomeCompletoFile() As String
        Get
            Return Me._NomeCompletoFile
        End Get
        Set(ByVal value As String)
            Me._NomeCompletoFile = value
        End Set
    End Property

    Public Property CodiceAttributo() As String
        Get
            Return Me._CodiceAttributo
        End Get
        Set(ByVal value As String)
            Me._CodiceAttributo = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' MemberwiseClone copies every field, and since all of them are strings or integers, changing
    ''' a property on the copy leaves the source unchanged.
    ''' </summary>
    Public Function Clona() As DocArcAllegato
        Return DirectCast(MemberwiseClone(), DocArcAllegato)
    End Function

End Class
