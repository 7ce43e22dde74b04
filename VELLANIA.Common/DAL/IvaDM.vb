' Reads VAT groups from OVTG in two forms. GetAll binds an SAP VatGroups business object's Browser
' to every row, ordered by Code. GetByKey maps the row for one code to a BO.VatGroups through
' DataReaderToClass, and returns the object from BO.VatGroupsSconosciuta.GetInstance when the code
' is missing.
Namespace DAL
Public Class IvaDM

    Public Shared Function GetAll() As SAPbobsCOM.VatGroups

        Dim result As SAPbobsCOM.VatGroups
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVatGroups)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM OVTG ORDER BY ""Code""")
        Return result

    End Function

    Public Shared Function GetByKey(vatCode As String) As BO.VatGroups

        Dim sql As String = String.Format("SELECT * FROM ""OVTG"" WHERE ""Code"" = '{0}'", Replace(vatCode, "'", "''"))
        Dim rec As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql)

        If rec.EoF Then
            Return BO.VatGroupsSconosciuta.GetInstance
        End If

        Return DataReaderToClass(rec)

    End Function

    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As BO.VatGroups

        Dim result As New BO.VatGroups

        With rec.Fields

            result.Code = .Item("Code").Value
            result.Name = .Item("Name").Value

            ' Only 'O' and 'I' are mapped. Any other Category value leaves result.Category at its
            ' default.
            Select Case CStr(.Item("Category").Value)
                Case "O"
                    result.Category = SAPbobsCOM.BoVatCategoryEnum.bovcOutputTax
                Case "I"
                    result.Category = SAPbobsCOM.BoVatCategoryEnum.bovcInputTax
            End Select

            result.TaxAccount = .Item("Account").Value
            ' Only an exact 'Y' becomes True, so 'N', 'y' or an empty value all give False.
            result.AcquisitionReverse = CStr(.Item("AcqstnRvrs").Value) = "Y"
            result.AcquisitionTaxAccount = .Item("AcqsTax").Value
            result.SplitPayment = CStr(.Item("SplitPaymt").Value) = "Y"
            result.SplitPaymentAccount = .Item("SplitPayAc").Value

        End With

        Return result

    End Function

End Class
End Namespace
