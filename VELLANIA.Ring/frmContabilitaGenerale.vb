' Binds the shared archiving report behaviour of frmReportArchiviazioneBase to one form. It names
' matrix "3" and columns "113" and "112", which hold each row's document key and object type.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Common
Friend NotInheritable Class frmContabilitaGenerale
    Inherits frmReportArchiviazioneBase

#Region "Costruttore"

    Public Sub New(ByVal formUID As String)
        MyBase.New(formUID)
    End Sub

#End Region

#Region "Proprieta"

    Protected Overrides ReadOnly Property UID_ColDocEntry() As String
        Get
            Return "113"
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_ColObjType() As String
        Get
            Return "112"
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_Matrix() As String
        Get
            Return "3"
        End Get
    End Property

#End Region


End Class
