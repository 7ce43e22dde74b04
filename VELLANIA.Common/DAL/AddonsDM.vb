' Keeps one row per add-on in an SAP Business One user table, matched on the U_Nome column, and
' exposes each add-on's schema version, installation text and license data. Some reads use raw DI
' API recordsets; others use B1Helper's deserialized recordset, mapped by DataReaderToClass.
' GetCurrDbVersion is the pivot: it returns 999 when the table or row is absent. UpdatesAvailable
' compares against that value, and UpdateVersion uses it to choose between inserting a row and
' updating it. Names have their single quotes doubled before they are embedded in SQL text.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
''' <summary>
''' Reads and writes the BRABENEX_ADDONS user table, with one row per add-on matched on U_Nome.
''' </summary>
Public Class AddonsDM

    Private Const ADDON_TABLE As String = "BRABENEX_ADDONS"

#Region "Read"
    ''' <summary>
    ''' True when the stored version is lower than the given one. For example, stored 3 and
    ''' addonDbVersion 4 give True; with no row, 999 &lt; 4 gives False.
    ''' </summary>
    Public Shared Function UpdatesAvailable(addonName As String, addonDbVersion As Integer) As Boolean
        Return GetCurrDbVersion(addonName) < addonDbVersion
    End Function

    Public Shared Function GetCurrDbVersion(addonName As String) As Integer
        Dim ut As SAPbobsCOM.UserTablesMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        Try
            ' The table is queried only when its definition exists; otherwise 999 is returned, the
            ' same as for a missing row.
            If ut.GetByKey(ADDON_TABLE) Then
                Dim rec As SAPbobsCOM.Recordset = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
                Dim sqlProgetto As String = String.Format("SELECT ""U_VersioneDb"" FROM ""@{0}"" WHERE ""U_Nome"" = '{1}'", ADDON_TABLE, Replace(addonName, "'", "''"))
                ' Stays 999 when no row matches the name.
                Dim currDbVerion As Integer = 999
                rec.DoQuery(sqlProgetto)
                If Not rec.EoF Then currDbVerion = rec.Fields.Item("U_VersioneDb").Value
                ComUtils.Release(rec)

                Return currDbVerion

            Else
                Return 999
            End If
        Catch ex As Exception
            ' Any failure, COM errors included, is rethrown with the original exception as its
            ' inner exception.
            Throw New ApplicationException("Errore in 'GetDbVersion'", ex)
        Finally
            ' The metadata object is released on every path, including the returns inside Try.
            ComUtils.Release(ut)
        End Try
    End Function

    Public Shared Sub UpdateVersion(addonName As String, addonDbVersion As Integer)

        ' 999 means there is no row for this add-on yet, so one is inserted; any other value means
        ' the row exists and only its version is overwritten.
        If GetCurrDbVersion(addonName) = 999 Then
            'Devo creare il record
            Dim utAddons As SAPbobsCOM.UserTable = AddOn.Company.UserTables.Item(ADDON_TABLE)
            ' Set the Table's Fields
            Dim nextId = UserTableDM.GetMaxCodiceUT("@BRABENEX_ADDONS") + 1
            ' Code and Name both take one more than the value UserTableDM.GetMaxCodiceUT returns,
            ' so a result of 7 produces a row coded "8".
            utAddons.Code = nextId.ToString
            utAddons.Name = nextId.ToString
            utAddons.UserFields.Fields.Item("U_Nome").Value = addonName
            utAddons.UserFields.Fields.Item("U_VersioneDb").Value = addonDbVersion
            ' Add the Table
            Dim retVal = utAddons.Add()
            ' The user-table object is released before the result is checked, so it is freed even
            ' when Add fails; the message then comes from the company's last error code and
            ' description.
            ComUtils.Release(utAddons)
            If retVal <> 0 Then Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Else
            'Devo aggiornarlo
            Dim rec As SAPbobsCOM.Recordset = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            ' The version is an Integer and goes into the SQL unquoted; only the name needs its
            ' quotes doubled.
            Dim sqlProgetto As String = String.Format("UPDATE ""@{0}"" SET ""U_VersioneDb"" = {1} WHERE ""U_Nome"" = '{2}'", ADDON_TABLE, addonDbVersion, Replace(addonName, "'", "''"))
            rec.DoQuery(sqlProgetto)
            ComUtils.Release(rec)
        End If


    End Sub

    Public Shared Sub UpdateInstallazione(addonName As String, installazione As String)
        Dim sql As String = ""
        Dim rs As SAPbobsCOM.Recordset = Nothing
        Try
            ' The installation text passes through ToSql and the name through quote doubling
            ' before both are embedded as literals.
            sql = String.Format("UPDATE ""@{0}"" SET ""U_Installazione"" = '{1}' WHERE ""U_Nome"" = '{2}'", ADDON_TABLE, installazione.ToSql, Replace(addonName, "'", "''"))
            rs = DAL.B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            ' LastSqlException carries the SQL that failed along with the inner exception.
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        Finally
            ComUtils.Release(rs)
        End Try
    End Sub


    Public Shared Function GetByName(addonName As String) As BO.AddonInstallInfo
        Dim aii As BO.AddonInstallInfo
        Dim sql As String = String.Format("SELECT * FROM ""@{0}"" WHERE ""U_Nome"" = '" & Replace(addonName, "'", "''") & "'", ADDON_TABLE)
        Dim recs As XmlStructure.B1RecordsetStructure.Recordset
        Try
            recs = DAL.B1Helper.ExecuteQueryAsNetRecordset(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' With no matching row, an AddonInstallInfoSconosciuto instance is returned instead of
        ' Nothing.
        If recs.Rows.Any Then
            ' If several rows share the name, only the first one is mapped.
            aii = DataReaderToClass(recs.Rows.First)
        Else
            aii = New BO.AddonInstallInfoSconosciuto
        End If
        Return aii
    End Function

    Public Shared Function GetChiaveLicenza(addonName As String) As String
        Dim sql As String = String.Format("SELECT ""U_ChiaveLicenza"" FROM ""@{0}"" WHERE ""U_Nome"" = '{1}'", ADDON_TABLE, Replace(addonName, "'", "''"))
        Dim rs As SAPbobsCOM.Recordset
        Try
            rs = DAL.B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.Message, ex, sql)
        End Try
        ' An empty string is returned when the add-on has no row.
        If rs.EoF Then
            Return ""
        Else
            Return rs.Fields.Item("U_ChiaveLicenza").Value
        End If
    End Function

    Public Shared Function GetNumeroAddons() As Integer
        Dim sql As String = String.Format("SELECT COUNT(*) FROM ""@{0}""", ADDON_TABLE)
        Dim rs As SAPbobsCOM.Recordset
        Try
            rs = DAL.B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.Message, ex, sql)
        End Try
        Try
            If rs.EoF Then
                Return 0
            Else
                ' COUNT(*) yields a single row, so its first field holds the number of add-on
                ' rows.
                Return rs.Fields.Item(0).Value
            End If
        Finally
            ComUtils.Release(rs)
        End Try
    End Function

    Public Shared Function Exists(addonName As String) As Boolean
        Dim sql As String = String.Format("SELECT 1 FROM ""@{0}"" WHERE ""U_Nome"" = '" & Replace(addonName, "'", "''") & "'", ADDON_TABLE)
        Dim rs As SAPbobsCOM.Recordset
        Try
            rs = DAL.B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException(ex.Message, ex, sql)
        End Try
        Try
            ' Existence depends only on whether a row comes back; the selected constant is never
            ' read.
            If rs.EoF Then
                Return False
            Else
                Return True
            End If
        Finally
            ComUtils.Release(rs)
        End Try
    End Function

#End Region

#Region "Create/Update/Delete"

    Public Shared Sub Aggiorna(aii As BO.AddonInstallInfo)
        Dim sql = ""
        Try
            ' Only the installation column of the row matching aii.Nome is written; the other
            ' fields of aii are ignored.
            sql = String.Format("UPDATE ""@{0}"" SET ""U_Installazione"" = '" & aii.Installazione.ToSql & "' WHERE ""U_Nome"" = '" & Replace(aii.Nome, "'", "''") & "'", ADDON_TABLE)
            ' The recordset from the UPDATE is released immediately because it has nothing to
            ' read.
            ComUtils.Release(DAL.B1Helper.ExecuteQuery(sql))
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
    End Sub

#End Region

#Region "Converter"

    ''' <summary>
    ''' Text columns are right-trimmed, and U_VersioneDb and U_NumeroUtenti are read as integers
    ''' through GetIntValue.
    ''' </summary>
    Private Shared Function DataReaderToClass(row As XmlStructure.B1RecordsetStructure.RecordsetRow) As BO.AddonInstallInfo
        Dim aii As New BO.AddonInstallInfo
        aii.Nome = row.GetField("U_Nome").Value.TrimEnd()
        aii.VersioneDb = row.GetField("U_VersioneDb").GetIntValue
        aii.Installazione = row.GetField("U_Installazione").Value.TrimEnd()
        aii.ChiaveLicenza = row.GetField("U_ChiaveLicenza").Value.TrimEnd()
        aii.NumeroUtenti = row.GetField("U_NumeroUtenti").GetIntValue()
        aii.ChiaveLicenzaAPI = row.GetField("U_ChiaveLicenzaAPI").Value.TrimEnd()
        Return aii
    End Function

#End Region

End Class
End Namespace
