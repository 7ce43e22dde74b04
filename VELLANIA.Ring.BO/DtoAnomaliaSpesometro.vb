''' <summary>
''' Carries one anomaly message for a business partner, optionally tied to a document through
''' nullable entry, number and date fields.
''' </summary>
Public Class DtoAnomaliaSpesometro
#Region "Costructor"
    Sub New()
        ObjectType = ""
    End Sub

    ''' <summary>
    ''' Every overload chains down to the parameterless constructor, so ObjectType is empty; this
    ''' two-argument form leaves Anomalia as Nothing.
    ''' </summary>
    Sub New(codiceBP As String, nomeBP As String)
        Me.New(codiceBP, nomeBP, Nothing)
    End Sub

    Sub New(codiceBP As String, nomeBP As String, anomalia As String)
        Me.New()
        Me.CardCode = codiceBP
        Me.CardName = nomeBP
        Me.Anomalia = anomalia
    End Sub
#End Region
#Region "Public propeterties"


    Public Property CardCode As String
    Public Property CardName As String

    Public Property ObjectType As String
    Public Property DocEntry As Integer?
    Public Property DocNum As Integer?
    Public Property DocDate As Date?
    Public Property Anomalia As String
#End Region


End Class
