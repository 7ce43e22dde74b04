' Holds one shared SAP Company that Initialize sets and every derived class can read. Company
' stays Nothing until Initialize has been called, and IsHana just forwards to Context.IsHana.
Namespace DAL
Public MustInherit Class DataContextBase

    Private Shared _Company As SAPbobsCOM.Company

    Public Shared Sub Initialize(company As SAPbobsCOM.Company)
        _Company = company
    End Sub


    Public Shared ReadOnly Property Company As SAPbobsCOM.Company
        Get
            Return _Company
        End Get
    End Property

    Public Shared ReadOnly Property IsHana As Boolean
        Get
            Return Context.IsHana
        End Get
    End Property

End Class
End Namespace
