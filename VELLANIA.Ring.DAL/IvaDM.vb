' Each function gets a VatGroups object from the company and binds its Browser to an OVTG query
' ordered by Code, so callers browse VAT groups row by row.
Imports VELLANIA.Common.DAL
Public Class IvaDM
    Public Shared Function GetAll() As SAPbobsCOM.VatGroups
        Dim dataObj As SAPbobsCOM.VatGroups = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)
        dataObj.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM OVTG ORDER BY ""Code""")
        Return dataObj
    End Function

    Public Shared Function GetPerTipoListaAnnuale(tipo As String) As SAPbobsCOM.VatGroups
        Dim dataObj As SAPbobsCOM.VatGroups = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)
        ' Doubling quotes keeps a value like O'X inside the TaxCtGr literal as O''X.
        dataObj.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM OVTG WHERE ""TaxCtGr"" = '" & Replace(tipo, "'", "''") & "' ORDER BY ""Code""")
        Return dataObj
    End Function
End Class
