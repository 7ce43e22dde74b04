Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.BO.Query

Namespace Servizi
    Public Class ServiziChartOfAccounts

        ''' <summary>
        ''' Passes the query object straight to ChartOfAccountsDM, which applies its criteria.
        ''' </summary>
        Public Shared Function EseguiQuery(ByVal q As ChartOfAccountsQuery) As SAPbobsCOM.ChartOfAccounts
            Return ChartOfAccountsDM.EseguiQuery(q)
        End Function

        Public Shared Function GetContiBancheInterne() As SAPbobsCOM.ChartOfAccounts

            Return ChartOfAccountsDM.GetContiBancheInterne()
        End Function

        ''' <summary>
        ''' Sets Postable, Finanse, NonAssociatiABancheInterne and OrdinaPerNomeConto to True.
        ''' Drawer stays Nothing and ListaCodiciConto stays empty. It then runs the query through
        ''' EseguiQuery.
        ''' </summary>
        Public Shared Function GetContiCassa() As SAPbobsCOM.ChartOfAccounts

            Dim q As New ChartOfAccountsQuery()
            q.Postable = True
            q.Finanse = True
            q.NonAssociatiABancheInterne = True
            q.OrdinaPerNomeConto = True
            Return ServiziChartOfAccounts.EseguiQuery(q)
        End Function

    End Class
End Namespace
