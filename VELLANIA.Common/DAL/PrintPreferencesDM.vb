' Returns the attachments folder path stored in OADP, reading only the first row, or an empty
' string when the table has no rows. Failures are wrapped in ApplicationException, and the
' recordset is released in Finally on every path.
Imports SAPbobsCOM
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common.Eccezioni
Imports VELLANIA.Common.DAL

Namespace DAL
Public Class PrintPreferencesDM

#Region "CRUD"

    Public Shared Function GetAttachmentsPath() As String

        Dim rec As Recordset
        rec = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Try

            rec.DoQuery("SELECT TOP 1 AttachPath FROM OADP")

            If rec.EoF Then
                Return ""
            End If

            Return rec.Fields.Item("AttachPath").Value.ToString

        Catch ex As Exception
            Throw New ApplicationException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name, ex)
        Finally
            ComUtils.Release(rec)
        End Try

    End Function

#End Region

End Class
End Namespace
