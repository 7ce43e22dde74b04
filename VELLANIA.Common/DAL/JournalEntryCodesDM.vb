' Lists every transaction code in OTRC as a BO.JournalEntryCode, ordered by description, with
' TrnsCode copied to Code and TrnsCodDsc to Name. A query failure is not wrapped here, and an
' empty table gives an empty list.
Imports System.Collections.Generic

Namespace DAL
Public Class JournalEntryCodesDM

    Public Shared Function GetAll() As IList(Of BO.JournalEntryCode)

        Dim result As New List(Of BO.JournalEntryCode)

        Dim rec = B1Helper.ExecuteQuery("SELECT ""TrnsCode"", ""TrnsCodDsc"" FROM ""OTRC"" ORDER BY ""TrnsCodDsc""")

        While Not rec.EoF

            result.Add(DataReaderToClass(rec))
            rec.MoveNext()

        End While

        Return result

    End Function

    Private Shared Function DataReaderToClass(r As SAPbobsCOM.Recordset) As BO.JournalEntryCode

        Dim result As New BO.JournalEntryCode

        With r.Fields

            result.Code = .Item("TrnsCode").Value.ToString
            result.Name = .Item("TrnsCodDsc").Value.ToString

        End With

        Return result

    End Function

End Class
End Namespace
