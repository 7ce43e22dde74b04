' Describes an Iva period by code, description, period kind, start month and end month, and
' exposes the valid codes as constants. The codes follow one pattern: M plus a two-digit month
' from 01 to 12, T plus 01 to 04 for the quarter constants, and AAA for the year constant. Neither
' constructor checks the code against these constants or the two months against each other, so
' values are stored exactly as given.
Imports System.Xml.Serialization
Imports System

Public Class PeriodoIva
    Public Const CODICE_PERIODO_GENNAIO As String = "M01"
    Public Const CODICE_PERIODO_FEBBRAIO As String = "M02"
    Public Const CODICE_PERIODO_MARZO As String = "M03"
    Public Const CODICE_PERIODO_APRILE As String = "M04"
    Public Const CODICE_PERIODO_MAGGIO As String = "M05"
    Public Const CODICE_PERIODO_GIUGNO As String = "M06"
    Public Const CODICE_PERIODO_LUGLIO As String = "M07"
    Public Const CODICE_PERIODO_AGOSTO As String = "M08"
    Public Const CODICE_PERIODO_SETTEMBRE As String = "M09"
    Public Const CODICE_PERIODO_OTTOBRE As String = "M10"
    Public Const CODICE_PERIODO_NOVEMBRE As String = "M11"
    Public Const CODICE_PERIODO_DICEMBRE As String = "M12"
    Public Const CODICE_PERIODO_1_TRIMESTRE As String = "T01"
    Public Const CODICE_PERIODO_2_TRIMESTRE As String = "T02"
    Public Const CODICE_PERIODO_3_TRIMESTRE As String = "T03"
    Public Const CODICE_PERIODO_4_TRIMESTRE As String = "T04"
    Public Const CODICE_PERIODO_ANNO As String = "AAA"
    ''' <summary>
    ''' An instance built with the parameterless constructor keeps these defaults: empty code and
    ''' description, EnumModalitaIVA.None, and both months at 0.
    ''' </summary>
    Private _CodPeriodo As String = ""
    Private _DesPeriodo As String = ""
    Private _TipoPeriodo As EnumModalitaIVA = EnumModalitaIVA.None
    Private _MeseInizio As Integer
    Private _MeseFine As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Example: passing CODICE_PERIODO_1_TRIMESTRE with months 1 and 3 stores exactly those values;
    ''' nothing is derived from the code.
    ''' </summary>
    Public Sub New(codPeriodo As String, desPeriodo As String, tipoPeriodo As EnumModalitaIVA, meseInizio As Integer, meseFine As Integer)

        _CodPeriodo = codPeriodo
        _DesPeriodo = desPeriodo
        _TipoPeriodo = tipoPeriodo
        _MeseInizio = meseInizio
        _MeseFine = meseFine

    End Sub

    Public Property CodPeriodo() As String
        Get
            Return Me._CodPeriodo
        End Get
        Set(ByVal value As String)
            Me._CodPeriodo = value
        End Set
    End Property

    Public Property DesPeriodo() As String
        Get
            Return Me._DesPeriodo
        End Get
        Set(ByVal value As String)
            Me._DesPeriodo = value
        End Set
    End Property

    Public Property TipoPeriodo() As EnumModalitaIVA
        Get
            Return Me._TipoPeriodo
        End Get
        Set(ByVal value As EnumModalitaIVA)
            Me._TipoPeriodo = value
        End Set
    End Property

    Public Property MeseInizio() As Integer
        Get
            Return Me._MeseInizio
        End Get
        Set(ByVal value As Integer)
            Me._MeseInizio = value
        End Set
    End Property

    Public Property MeseFine() As Integer
        Get
            Return Me._MeseFine
        End Get
        Set(ByVal value As Integer)
            Me._MeseFine = value
        End Set
    End Property

End Class
