Imports VELLANIA.Common.DAL

Namespace Servizi
    Public Class ServiziHouseBankAccounts

        ''' <summary>
        ''' Returns the HouseBankAccounts collection from HouseBankAccountsDM unchanged.
        ''' </summary>
        Public Shared Function GetAll() As SAPbobsCOM.HouseBankAccounts
            Return HouseBankAccountsDM.GetAll
        End Function

        ''' <summary>
        ''' Filtering by account happens inside HouseBankAccountsDM; this method only forwards the
        ''' argument and the result.
        ''' </summary>
        Public Shared Function GetByAccount(ByVal account As String) As SAPbobsCOM.HouseBankAccounts
            Return HouseBankAccountsDM.GetByAccount(account)
        End Function

    End Class
End Namespace
