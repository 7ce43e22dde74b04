' Associates a FormType with a CardCodeColId and a GridItemUID through plain get/set properties.
Imports System.Xml.Serialization
Imports System

Public Class RptFormType

    Private _FormType As String = ""
    Private _CardCodeColId As String = ""
    ''' <summary>
    ''' This field has no initializer, so GridItemUID returns Nothing until set, while the other two
    ''' properties start as empty strings.
    ''' </summary>
    Private _GridItemUID As String

#Region " Proprieta' "

    Public Property FormType() As String
        Get
            Return Me._FormType
        End Get
        Set(ByVal value As String)
            Me._FormType = value
        End Set
    End Property

    Public Property CardCodeColId() As String
        Get
            Return Me._CardCodeColId
        End Get
        Set(ByVal value As String)
            Me._CardCodeColId = value
        End Set
    End Property

    Public Property GridItemUID() As String
        Get
            Return Me._GridItemUID
        End Get
        Set(ByVal value As String)
            Me._GridItemUID = value
        End Set
    End Property

#End Region

End Class
