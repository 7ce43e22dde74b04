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

    ''' <summary>
    ''' A fresh company opened by the client stand-in, and the add-on connected to it as its start does (AddOn.Connect with
    ''' the client's connection string). What the client prints goes to Uscita.
    ''' </summary>
    Function Client() As SAPbouiCOM.Application
        _numero += 1
        SAPbobsCOM.StandIn.CompanyDB = "CLIENT" & _numero
        SAPbobsCOM.StandIn.DropCompany(SAPbobsCOM.StandIn.CompanyDB)
        Uscita = New IO.StringWriter()
        SAPbouiCOM.StandIn.Output = Uscita
        AddOn.Connect("Avvio in corso...", "", "0030002C0030")
        ' The client lives as long as the process: what earlier tests left open is closed, and every event passes again.
        For Each f As SAPbouiCOM.Form In AddOn.sboApp.Forms
            f.Close()
        Next
        AddOn.ResetEventFilters()
        Return AddOn.sboApp
    End Function

    Public Uscita As New IO.StringWriter()

    ''' <summary>Plays session script lines on the client stand-in.</summary>
    Sub Sessione(ParamArray righe As String())
        SAPbouiCOM.StandIn.Run(righe)
    End Sub

    Sub Esegui(sql As String)
        DAL.B1Helper.ExecuteQuery(sql)
    End Sub

End Module

<CollectionDefinition("Azienda", DisableParallelization:=True)>
Public Class AziendaCollection
End Class
