Imports VELLANIA.Common.BO
Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziIva

        ''' <summary>
        ''' Returns the SAP VatGroups collection, not the BO.VatGroups class that GetByKey returns.
        ''' </summary>
        Public Shared Function GetAll() As SAPbobsCOM.VatGroups
            Return IvaDM.GetAll
        End Function

        ''' <summary>
        ''' The lookup by code is delegated to IvaDM.
        ''' </summary>
        Public Shared Function GetByKey(ByVal vatCode As String) As VatGroups
            Return IvaDM.GetByKey(vatCode)
        End Function


    End Class
End Namespace
