' Holds, for an Iva register, an Id, the register code and description, a period string, a year,
' and a starting and ending page. String fields start empty and integers start at zero, and the
' properties store whatever they are given. The private fields sit inside the Proprieta region and
' the constructor inside Metodi, while the public properties follow outside both regions.
Imports System.Xml.Serialization
Imports System

Public Class RegistroIvaProgressivo

#Region "Proprieta"

    Private _Id As String = ""
    Private _CodiceRegistroIva As String = ""
    Private _DescrizioneRegistroIva As String = ""
    Private _Periodo As String = ""
    Private _Anno As Integer
    Private _PaginaIniziale As Integer
    Private _PaginaFinale As Integer

#End Region

#Region "Metodi"

    ''' <summary>
    ''' Sets nothing, so a new record has Anno, PaginaIniziale and PaginaFinale at 0 until they are
    ''' assigned.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

    Public Property Id() As String
        Get
            Return Me._Id
        End Get
        Set(ByVal value As String)
            Me._Id = value
        End Set
    End Property

    Public Property CodiceRegistroIva() As String
        Get
            Return Me._CodiceRegistroIva
        End Get
        Set(ByVal value As String)
            Me._CodiceRegistroIva = value
        End Set
    End Property

    Public Property DescrizioneRegistroIva() As String
        Get
            Return Me._DescrizioneRegistroIva
        End Get
        Set(ByVal value As String)
            Me._DescrizioneRegistroIva = value
        End Set
    End Property

    Public Property Periodo() As String
        Get
            Return Me._Periodo
        End Get
        Set(ByVal value As String)
            Me._Periodo = value
        End Set
    End Property

    Public Property Anno() As Integer
        Get
            Return Me._Anno
        End Get
        Set(ByVal value As Integer)
            Me._Anno = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing keeps PaginaIniziale at or below PaginaFinale, so callers must set a consistent
    ''' pair.
    ''' </summary>
    Public Property PaginaIniziale() As Integer
        Get
            Return Me._PaginaIniziale
        End Get
        Set(ByVal value As Integer)
            Me._PaginaIniziale = value
        End Set
    End Property

    Public Property PaginaFinale() As Integer
        Get
            Return Me._PaginaFinale
        End Get
        Set(ByVal value As Integer)
            Me._PaginaFinale = value
        End Set
    End Property

End Class
