' Links a base document line, given by BaseType, BaseEntry and BaseLine, to a target ObjectType
' and DocEntry, using only get/set properties. The Obsolete attribute makes the compiler warn at
' each use of the class. Unlike the neighbouring records, its string fields have no initializer,
' so BaseType and ObjectType return Nothing until they are assigned.
Imports System.Xml.Serialization
Imports System

<Obsolete()>
Public Class DocArcRel
    Private _BaseType As String
    Private _BaseEntry As Integer
    Private _BaseLine As Integer
    Private _ObjectType As String
    Private _DocEntry As Integer

#Region "Proprieta"

    Public Property BaseType() As String
        Get
            Return Me._BaseType
        End Get
        Set(ByVal value As String)
            Me._BaseType = value
        End Set
    End Property

    Public Property BaseEntry() As Integer
        Get
            Return Me._BaseEntry
        End Get
        Set(ByVal value As Integer)
            Me._BaseEntry = value
        End Set
    End Property

    Public Property BaseLine() As Integer
        Get
            Return Me._BaseLine
        End Get
        Set(ByVal value As Integer)
            Me._BaseLine = value
        End Set
    End Property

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
#End Region
End Class
