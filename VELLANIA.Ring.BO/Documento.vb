' Describes a document header by object type and entry, along with its number, date, card code and
' card name. Callers either create an empty instance and set its properties, or pass the object
' type and entry pair to the second constructor. String fields default to empty strings, DocNum to
' zero and DocDate to Date.MinValue.
Imports System.Xml.Serialization
Imports System
Public Class Documento
    Private _ObjectType As String = ""
    Private _DocEntry As Integer
    Private _DocNum As Integer
    Private _DocDate As Date
    Private _CardCode As String = ""
    Private _CardName As String = ""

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

    Public Property DocNum() As Integer
        Get
            Return Me._DocNum
        End Get
        Set(ByVal value As Integer)
            Me._DocNum = value
        End Set
    End Property

    Public Property DocDate() As Date
        Get
            Return Me._DocDate
        End Get
        Set(ByVal value As Date)
            Me._DocDate = value
        End Set
    End Property

    Public Property CardCode() As String
        Get
            Return Me._CardCode
        End Get
        Set(ByVal value As String)
            Me._CardCode = value
        End Set
    End Property

    Public Property CardName() As String
        Get
            Return Me._CardName
        End Get
        Set(ByVal value As String)
            Me._CardName = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Declaring the two-argument constructor removes the implicit parameterless one, so this empty
    ''' body keeps New Documento() available.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets only the identifying pair; DocNum stays 0, DocDate stays Date.MinValue and both card
    ''' strings stay empty.
    ''' </summary>
    Public Sub New(ByVal objectType As String, ByVal docEntry As Integer)
        _ObjectType = objectType
        _DocEntry = docEntry
    End Sub

End Class
