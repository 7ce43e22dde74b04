' Returns a BusinessPlaces object whose browser walks every OBPL branch row.
Namespace DAL
Public Class BranchesDM

    Public Shared Function GetAll() As SAPbobsCOM.BusinessPlaces
        Dim bp As SAPbobsCOM.BusinessPlaces = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPlaces)
        bp.Browser.Recordset = DAL.B1Helper.ExecuteQuery("SELECT * FROM ""OBPL"" A")
        Return bp
    End Function

End Class
End Namespace
