Namespace BO
    Public Class VatGroupsSconosciuta
        Inherits VatGroups

        ''' <summary>
        ''' The single shared instance, created on the first GetInstance call and reused afterwards.
        ''' </summary>
        Private Shared _Istanza As VatGroupsSconosciuta = Nothing

        ''' <summary>
        ''' The protected constructor stops outside code from using New directly, so callers obtain
        ''' the instance through GetInstance.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public Shared Function GetInstance() As VatGroupsSconosciuta
            ' The first call creates the instance; later calls return the same object, so any
            ' change made to its properties is seen by every caller.
            If _Istanza Is Nothing Then
                _Istanza = New VatGroupsSconosciuta
            End If
            Return _Istanza
        End Function
    End Class

    Public Class VatGroups

        ''' <summary>
        ''' All string properties start empty. Category and the two Boolean flags keep their type
        ''' defaults: the enum's zero value and False.
        ''' </summary>
        Public Sub New()

            Code = ""
            Name = ""
            TaxAccount = ""
            AcquisitionTaxAccount = ""
            SplitPaymentAccount = ""
        End Sub

        Public Property Code() As String
        Public Property Name() As String
        Public Property Category() As SAPbobsCOM.BoVatCategoryEnum
        Public Property TaxAccount() As String
        Public Property AcquisitionReverse() As Boolean
        Public Property AcquisitionTaxAccount() As String
        Public Property SplitPayment() As Boolean
        Public Property SplitPaymentAccount() As String

    End Class
End Namespace
