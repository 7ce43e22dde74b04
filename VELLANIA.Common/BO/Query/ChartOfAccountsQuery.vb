Namespace BO.Query
    Public Class ChartOfAccountsQuery
        ''' <summary>
        ''' A nullable flag left as Nothing leaves that criterion unset. ListaCodiciConto starts as
        ''' an empty list rather than Nothing.
        ''' </summary>
        Public Postable As Boolean?
        Public Drawer As Integer?
        Public Finanse As Boolean?
        Public NonAssociatiABancheInterne As Boolean?
        Public ListaCodiciConto As IList(Of String) = New List(Of String)
        Public OrdinaPerNomeConto As Boolean?

    End Class
End Namespace
