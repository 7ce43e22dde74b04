' Holds a fixed list of two plafond VAT groups and builds the yearly plafond summary report. The
' shared constructor fills the list once, and GruppiIva returns that same list instance on every
' call. GetReportRiepilogo fills the Crystal report with the year's dataset, the company name,
' address and tax ID from the admin info, and both group descriptions.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports CrystalDecisions.CrystalReports.Engine

Public Class ServiziPlafond

    Private Shared _GruppiIva As IList(Of PlafondGruppoIva)

    Shared Sub New()
        _GruppiIva = GetAllGruppoIva()
    End Sub

    Public Shared ReadOnly Property GruppiIva As IList(Of PlafondGruppoIva)
        Get
            Return _GruppiIva
        End Get
    End Property


    Private Shared Function GetAllGruppoIva() As IList(Of PlafondGruppoIva)
        Return New List(Of PlafondGruppoIva) From {
            New PlafondGruppoIva With {.Codice = "00000001", .Descrizione = "Acquisto merci non imp. Art. 8c"},
            New PlafondGruppoIva With {.Codice = "00000002", .Descrizione = "Import merci non imp. Art. 8c - boll.dog."}
        }

    End Function

    Public Shared Function GetReportRiepilogo(anno As Integer) As ReportDocument

        Dim adminInfo = Context.Company.GetCompanyService().GetAdminInfo()
        Dim reportDoc As ReportDocument
        reportDoc = New rptRiepilogoPlafond

        reportDoc.SetDataSource(PlafondDM.StampaRiepilogoPlafond.GetDataSetRiepilogoPlafond(anno))
        reportDoc.SetParameterValue("CompanyName", adminInfo.CompanyName)
        reportDoc.SetParameterValue("CompanyAddress", adminInfo.Address)
        reportDoc.SetParameterValue("PartitaIVA", adminInfo.FederalTaxID)

        ' Indexes 0 and 1 depend on the order of GetAllGruppoIva: the first group feeds parameter
        ' 1 and the second feeds parameter 2.
        reportDoc.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva1", GruppiIva(0).Descrizione)
        reportDoc.SetParameterValue("PlafondDescrizioneAcquistiGruppoIva2", GruppiIva(1).Descrizione)

        Return reportDoc

    End Function

End Class
