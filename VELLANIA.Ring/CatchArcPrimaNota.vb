' Reuses CatchArcDocs for journal entries, reading the key from JdtNum under JournalEntryParams
' instead of DocEntry.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Public Class CatchArcPrimaNota
    Inherits CatchArcDocs

#Region "Inizializzazione"

    Public Sub New(ByVal formUID As String, ByVal DomandaArcDopoAggiunta As Boolean)
        MyBase.New(formUID, DomandaArcDopoAggiunta)
    End Sub

    Protected Overrides ReadOnly Property DocIdNode() As String
        Get
            Return "JournalEntryParams/JdtNum"
        End Get
    End Property

#End Region

End Class
