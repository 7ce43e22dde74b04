' Loads a leasing contract's VAT group lazily through the company's business-object API the first
' time Iva is read, using the base CodiceIva as the key.
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM

Friend Class ContrattoLeasingProxy
    Inherits BO.ContrattoLeasing

    Public Overrides Property Iva As VatGroups
        Get
            If Not IvaLoaded Then
                Dim oIva As VatGroups = DataContextBase.Company.GetBusinessObject(BoObjectTypes.oVatGroups)
                ' If the key is not found, the flag stays false and the base value is returned
                ' unchanged, so each later read queries again.
                If oIva.GetByKey(MyBase.CodiceIva) Then
                    MyBase.Iva = oIva
                    IvaLoaded = True
                End If
            End If
            Return MyBase.Iva
        End Get
        Set(ByVal value As VatGroups)
            MyBase.Iva = value
        End Set
    End Property

End Class
