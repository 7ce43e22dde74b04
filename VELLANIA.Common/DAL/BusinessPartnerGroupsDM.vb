' Loads business partner groups from OCRG, ordered by group name, into a BusinessPartnerGroups
' object for browsing. The two public methods only choose the group type that the private query
' filters on: C for customers or S for suppliers.
Imports VELLANIA.Common.DAL

Namespace DAL
Public Class BusinessPartnerGroupsDM

    Public Shared Function GetAllCliente() As SAPbobsCOM.BusinessPartnerGroups
        Return GetAllByTipo("C")
    End Function

    Public Shared Function GetAllFornitore() As SAPbobsCOM.BusinessPartnerGroups
        Return GetAllByTipo("S")
    End Function

    ''' <param name="tipoGruppo">C=CLIENTE, S=FORNITORE</param>
    Private Shared Function GetAllByTipo(tipoGruppo As String) As SAPbobsCOM.BusinessPartnerGroups
        Dim bpg As SAPbobsCOM.BusinessPartnerGroups = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartnerGroups)
        bpg.Browser.Recordset = B1Helper.ExecuteQuery(String.Format("SELECT * FROM ""OCRG"" WHERE ""GroupType"" = '{0}' ORDER BY ""GroupName""", tipoGruppo))
        Return bpg
    End Function

End Class
End Namespace
