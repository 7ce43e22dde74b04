''' <summary>
''' Holds the header data of one document: identifiers, dates, status, business partner, total and
''' currency, notes and series. Every string property except NomeSerie starts as an empty string.
''' </summary>
Public Class DtoBozza
    Public Property ObjType As String = ""
    Public Property DocEntry As Integer
    Public Property DocObjectCode As String = ""
    Public Property NumDoc As Integer
    Public Property NumeroRiferimento As String = ""
    Public Property DataReg As Date
    Public Property DataDoc As Date
    Public Property Stato As String = ""

    Public Property CardCode As String = ""
    Public Property CardName As String = ""

    Public Property TotDoc As Double
    Public Property Divisa As String = ""
    Private _TotDocValuta As Double

    Public Property Osservazioni As String = ""

    Public Property CONAI As Boolean

    Public Property IdSerie As Integer
    ''' <summary>
    ''' Unlike the other strings, NomeSerie has no initializer, so it is Nothing until assigned.
    ''' </summary>
    Public Property NomeSerie As String
End Class
