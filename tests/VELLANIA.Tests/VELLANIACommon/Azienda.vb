Imports VELLANIA.Common
Imports Xunit

''' <summary>
''' A fresh, empty company database of the data API stand-in (in memory), connected and handed to
''' AddOn and the DAL as the add-on's own Company. Tests using it share AddOn's state, so they run
''' one at a time in the "Azienda" collection.
''' </summary>
Friend Module Azienda

    Private _numero As Integer

    Function Nuova() As SAPbobsCOM.Company
        _numero += 1
        Dim nome = "TEST" & _numero
        SAPbobsCOM.StandIn.DropCompany(nome)
        Dim company As New SAPbobsCOM.Company With {.CompanyDB = nome, .UserName = "manager"}
        Assert.Equal(0, company.Connect())
        AddOn.InitializeCompany(company)
        DAL.DataContextBase.Initialize(company)
        Return company
    End Function

    Sub Esegui(sql As String)
        DAL.B1Helper.ExecuteQuery(sql)
    End Sub

End Module

<CollectionDefinition("Azienda", DisableParallelization:=True)>
Public Class AziendaCollection
End Class
