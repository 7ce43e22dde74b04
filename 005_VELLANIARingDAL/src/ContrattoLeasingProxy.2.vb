Imports VELLANIA.Ring.BO
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL

Friend Class ContrattoLeasingProxy
    Inherits ContrattoLeasing
    Public Overrides Property Iva As VatGroups
        Get
            If Not IvaLoaded Then
                Dim o As VatGroups
                o = DataContextBase.Company.GetBusinessObject(BoObjectTypes.oVatGroups)
                ' A failed lookup leaves IvaLoaded false, so every later read retries GetByKey and
                ' returns whatever the base holds.
                If o.GetByKey(CodiceIva) Then MyBase.Iva = o : IvaLoaded = True
            End If
            Return MyBase.Iva
        End Get
        Set(value As VatGroups)
            MyBase.Iva = value
        End Set
    End Property
End Class
