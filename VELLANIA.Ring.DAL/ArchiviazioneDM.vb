Imports System.IO
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

''' <summary>
''' The archived attachments of documents (table @BRABENEX_DOCARCALL, keyed by ObjType, DocEntry and
''' DocProg). Each attachment is a copy of the chosen file kept in the archive folder.
''' </summary>
Public Class ArchiviazioneDM

    Const TABELLA As String = "@BRABENEX_DOCARCALL"

    ''' <summary>
    ''' The document's attachments in DocProg order; with attributi, only those with one of the
    ''' given attribute codes.
    ''' </summary>
    Public Shared Function CaricaAllegati(objectType As String, docEntry As Integer, Optional attributi() As String = Nothing) As List(Of DocArcAllegato)
        Dim lista As New List(Of DocArcAllegato)
        Dim sql As String = $"SELECT ""U_ObjType"", ""U_DocEntry"", ""U_DocProg"", ""U_Descrizione"", ""U_NomeCompletoFile"", ""U_CodiceAttributo"" FROM ""{TABELLA}"" " &
                            $"WHERE ""U_ObjType"" = '{objectType.ToSql}' AND ""U_DocEntry"" = {docEntry}"
        If attributi IsNot Nothing AndAlso attributi.Any Then
            sql &= $" AND ""U_CodiceAttributo"" IN ('{String.Join("', '", attributi.Select(Function(a) a.ToSql))}')"
        End If
        sql &= " ORDER BY ""U_DocProg"""
        Try
            Dim rs = B1Helper.ExecuteQuery(sql)
            While Not rs.EoF
                lista.Add(New DocArcAllegato With {
                    .ObjectType = CStr(rs.Fields.Item("U_ObjType").Value),
                    .DocEntry = CInt(rs.Fields.Item("U_DocEntry").Value),
                    .DocProg = CInt(rs.Fields.Item("U_DocProg").Value),
                    .Descrizione = CStr(rs.Fields.Item("U_Descrizione").Value),
                    .NomeCompletoFile = CStr(rs.Fields.Item("U_NomeCompletoFile").Value),
                    .CodiceAttributo = CStr(rs.Fields.Item("U_CodiceAttributo").Value)})
                rs.MoveNext()
            End While
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Copies nomeFile into the archive folder under the document's next progressive number and records
    ''' it; allegato gets that number and the archived file's full name.
    ''' </summary>
    Public Shared Sub InsertAllegato(allegato As DocArcAllegato, nomeFile As String, cartellaArchiviazione As String)
        allegato.DocProg = GetProssimoProgressivo(allegato.ObjectType, allegato.DocEntry)
        allegato.NomeCompletoFile = NomeFileArchiviato(cartellaArchiviazione, allegato, nomeFile)
        File.Copy(nomeFile, allegato.NomeCompletoFile, False)
        Dim codice As String = UserTableDM.GetNextCodice(TABELLA)
        Dim sql As String = $"INSERT INTO ""{TABELLA}"" (""Code"", ""Name"", ""U_ObjType"", ""U_DocEntry"", ""U_DocProg"", ""U_Descrizione"", ""U_NomeCompletoFile"", ""U_CodiceAttributo"") " &
                            $"VALUES ('{codice}', '{codice}', '{allegato.ObjectType.ToSql}', {allegato.DocEntry}, {allegato.DocProg}, '{allegato.Descrizione.ToSql}', '{allegato.NomeCompletoFile.ToSql}', '{allegato.CodiceAttributo.ToSql}')"
        Esegui(sql)
    End Sub

    ''' <summary>
    ''' Writes the description and attribute of the attachment with the same key.
    ''' </summary>
    Public Shared Sub AggiornaAllegato(allegato As DocArcAllegato)
        Esegui($"UPDATE ""{TABELLA}"" SET ""U_Descrizione"" = '{allegato.Descrizione.ToSql}', ""U_CodiceAttributo"" = '{allegato.CodiceAttributo.ToSql}' " & WhereChiave(allegato))
    End Sub

    ''' <summary>
    ''' Removes the record; the archived file stays in the folder.
    ''' </summary>
    Public Shared Sub EliminaAllegato(allegato As DocArcAllegato)
        Esegui($"DELETE FROM ""{TABELLA}"" " & WhereChiave(allegato))
    End Sub

    ''' <summary>
    ''' Moves the attachments (read under a draft's key) to the document the draft became: each gets
    ''' the new document's next progressive number and its file is renamed in the archive folder.
    ''' </summary>
    Public Shared Sub CambiaChiave(allegati As IList(Of DocArcAllegato), objectType As String, docEntry As Integer, cartellaArchiviazione As String)
        For Each allegato In allegati
            Dim nuovo As DocArcAllegato = allegato.Clona()
            nuovo.ObjectType = objectType
            nuovo.DocEntry = docEntry
            nuovo.DocProg = GetProssimoProgressivo(objectType, docEntry)
            nuovo.NomeCompletoFile = NomeFileArchiviato(cartellaArchiviazione, nuovo, allegato.NomeCompletoFile)
            If File.Exists(allegato.NomeCompletoFile) Then File.Move(allegato.NomeCompletoFile, nuovo.NomeCompletoFile)
            Esegui($"UPDATE ""{TABELLA}"" SET ""U_ObjType"" = '{nuovo.ObjectType.ToSql}', ""U_DocEntry"" = {nuovo.DocEntry}, ""U_DocProg"" = {nuovo.DocProg}, " &
                   $"""U_NomeCompletoFile"" = '{nuovo.NomeCompletoFile.ToSql}' " & WhereChiave(allegato))
        Next
    End Sub

    Public Shared Function IsAttributoUsato(codiceAttributo As String) As Boolean
        Dim sql As String = $"SELECT COUNT(*) FROM ""{TABELLA}"" WHERE ""U_CodiceAttributo"" = '{codiceAttributo.ToSql}'"
        Try
            Return CInt(B1Helper.ExecuteQuery(sql).Fields.Item(0).Value) > 0
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
    End Function

    Private Shared Function GetProssimoProgressivo(objectType As String, docEntry As Integer) As Integer
        Dim sql As String = $"SELECT MAX(""U_DocProg"") FROM ""{TABELLA}"" WHERE ""U_ObjType"" = '{objectType.ToSql}' AND ""U_DocEntry"" = {docEntry}"
        Try
            Dim massimo As Object = B1Helper.ExecuteQuery(sql).Fields.Item(0).Value
            Return If(IsDBNull(massimo) OrElse massimo Is Nothing, 0, CInt(massimo)) + 1
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
    End Function

    ''' <summary>
    ''' ObjType_DocEntry_DocProg with the original file's extension, e.g. 18_25_1.pdf.
    ''' </summary>
    Private Shared Function NomeFileArchiviato(cartella As String, allegato As DocArcAllegato, fileOriginale As String) As String
        Return Path.Combine(cartella, $"{allegato.ObjectType}_{allegato.DocEntry}_{allegato.DocProg}{Path.GetExtension(fileOriginale)}")
    End Function

    Private Shared Function WhereChiave(allegato As DocArcAllegato) As String
        Return $"WHERE ""U_ObjType"" = '{allegato.ObjectType.ToSql}' AND ""U_DocEntry"" = {allegato.DocEntry} AND ""U_DocProg"" = {allegato.DocProg}"
    End Function

    Private Shared Sub Esegui(sql As String)
        Try
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
    End Sub

End Class
