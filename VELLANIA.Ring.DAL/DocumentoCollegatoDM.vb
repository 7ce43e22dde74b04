' Stores links between pairs of documents in the user table @BRABENEX_DOCLINK, each row holding an
' object type and two document ids. Reading looks up a document on either side of the link, then
' loads the other document through a DI API business object to fill in its number, date and,
' except for journal entries, its business partner. Crea inserts a link under the next free code,
' and Elimina removes a link whichever way round its two ids were stored.
Imports System.Reflection
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports PRINOFEN.Common.AppFX.Utils

Public Class DocumentoCollegatoDM

    Public Shared Function GetDocumentiCollegati(objectType As String, idOggetto As Integer) As IList(Of Documento)

        Dim result As New List(Of Documento)
        Dim rec As Recordset

        ' Both id columns are tested so that a link is found whichever side the document was
        ' stored on; quotes in the object type are doubled to keep the literal intact.
        Dim sql As String = "SELECT A.* FROM ""@BRABENEX_DOCLINK"" A " &
            " WHERE A.""U_ObjType"" = '" & Replace(objectType, "'", "''") & "'" &
            " AND (A.""U_IdOggetto1"" = " & idOggetto & " OR A.""U_IdOggetto2"" = " & idOggetto & ")"

        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            ' The failing SQL text travels with the exception so the caller can see the exact
            ' statement.
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod().Name & ".", ex, sql)
        End Try

        ' The COM recordset is released in Finally, so it is freed even if loading a linked
        ' document throws partway through the loop.
        Try
            While rec.EoF = False
                Dim tmp As Documento = DataReaderToClass(idOggetto, rec)
                result.Add(tmp)
                rec.MoveNext()
            End While
        Finally
            ComUtils.Release(rec)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns the document at the other end of the link. Example: for a row with IdOggetto1 = 10
    ''' and IdOggetto2 = 25, asking with idOggetto 25 gives DocEntry 10. If neither column matches,
    ''' DocEntry keeps its default.
    ''' </summary>
    Private Shared Function DataReaderToClass(idOggetto As Integer, rec As SAPbobsCOM.Recordset) As Documento
        Dim result As Documento = New Documento

        Dim idObj1 As Integer = CInt(rec.Fields.Item("U_IdOggetto1").Value)
        Dim idObj2 As Integer = CInt(rec.Fields.Item("U_IdOggetto2").Value)

        result.ObjectType = rec.Fields.Item("U_ObjType").Value

        If idOggetto = idObj1 Then
            result.DocEntry = idObj2
        Else
            If idOggetto = idObj2 Then
                result.DocEntry = idObj1
            End If
        End If

        ' Journal entries are not a Documents object, so they are loaded through JournalEntries
        ' and leave CardCode and CardName unset.
        If result.ObjectType = CInt(BoObjectTypes.oJournalEntries).ToString Then
            Dim journalEntry As JournalEntries
            journalEntry = DataContextBase.Company.GetBusinessObject(BoObjectTypes.oJournalEntries)
            ' When GetByKey finds nothing, the entry is still returned, with only ObjectType and
            ' DocEntry set.
            If journalEntry.GetByKey(result.DocEntry) Then
                result.DocNum = journalEntry.Number
                result.DocDate = journalEntry.ReferenceDate
            End If
            ComUtils.Release(journalEntry)
        Else
            Dim doc As Documents
            ' Any other type is parsed to an integer and cast to BoObjectTypes. CInt throws on a
            ' non-numeric type, and the object created must support the Documents interface.
            doc = DataContextBase.Company.GetBusinessObject(CType(CInt(result.ObjectType), BoObjectTypes))
            If doc.GetByKey(result.DocEntry) Then
                result.DocNum = doc.DocNum
                result.DocDate = doc.DocDate
                result.CardCode = doc.CardCode
                result.CardName = doc.CardName
            End If
            ComUtils.Release(doc)
        End If


        Return result
    End Function

    Public Shared Sub Crea(e As DocumentoCollegato)
        Dim cmd As String = ""
        ' The code is fetched before the insert and is used as both Code and Name.
        Dim id As String = UserTableDM.GetNextCodice("@BRABENEX_DOCLINK")
        Try
            cmd = "INSERT INTO ""@BRABENEX_DOCLINK"" (""Code"", ""Name"", ""U_ObjType"", ""U_IdOggetto1"", ""U_IdOggetto2"") VALUES ('" & id & "', '" & id & "', '" & Replace(e.ObjectType, "'", "''") & "', " & e.IdOggetto1 & ", " & e.IdOggetto2 & ")"
            B1Helper.ExecuteQuery(cmd)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, cmd)
        End Try
    End Sub

    Public Shared Sub Elimina(e As DocumentoCollegato)
        Dim cmd As String = ""
        Try
            ' Both orderings of the pair are matched, so a link saved as (A, B) is also removed
            ' when asked with (B, A).
            cmd = "DELETE FROM ""@BRABENEX_DOCLINK"" " &
                "WHERE ""U_ObjType"" = '" & Replace(e.ObjectType, "'", "''") & "' " &
                "AND ( (""U_IdOggetto1"" = " & e.IdOggetto1 & " AND ""U_IdOggetto2"" = " & e.IdOggetto2 & ") " &
                "OR " &
                "       (""U_IdOggetto1"" = " & e.IdOggetto2 & " AND ""U_IdOggetto2"" = " & e.IdOggetto1 & ") " &
                ")"
            B1Helper.ExecuteQuery(cmd)
        Catch ex As Exception
            Throw New LastSqlException(ex.ToString, ex, cmd)
        End Try
    End Sub

End Class
