''' <summary>
''' Applies the base report behaviour to a form whose matrix is item "3", with DocEntry in column
''' "12" and object type in column "13". Because these are constants, they can be read safely during
''' the base constructor.
''' </summary>
Friend NotInheritable Class frmReportFatturatoGruppi
    Inherits frmReportFatturatoBase

    Private Const _UID_ColDocEntry As String = "12"
    Private Const _UID_ColObjType As String = "13"
    Private Const _UID_Matrix As String = "3"

    Protected Overrides ReadOnly Property UID_ColDocEntry As String
        Get
            Return _UID_ColDocEntry
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_ColObjType As String
        Get
            Return _UID_ColObjType
        End Get
    End Property


    Protected Overrides ReadOnly Property UID_Matrix As String
        Get
            Return _UID_Matrix
        End Get
    End Property

    Public Sub New(ByVal formUID As String)
        MyBase.New(formUID)

    End Sub

End Class
