' Loads and saves a user's Bp restrictions and account-grouping restrictions, kept in user tables
' keyed by U_IdUtente and in a user field of the SAP Business One user. GetByKey fills the
' superuser flag, the property flags and the include and exclude lists, then derives BpConsentiti
' from all of them. Saving replaces data wholesale: each table's rows for the user are deleted and
' reinserted inside one company transaction, which is rolled back on error. Query failures are
' rethrown as LastSqlException carrying the SQL text.
Imports System.Reflection
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class UtenteDM

#Region " Metodi statici pubblici "
    Public Shared Function GetByKey(ByVal idUtente As Integer) As Utente
        Dim retVal As New Utente With {.Id = idUtente}

        FillProprietaComuni(retVal)

        FillBpProprieta(retVal)
        FillBpInclusi(retVal)
        FillBpEsclusi(retVal)
        ' GetBpConsentiti reads BpProprieta, IncludiBpNoProprieta, BpInclusi and BpEsclusi, so it
        ' must run after the three fills above.
        retVal.BpConsentiti = GetBpConsentiti(retVal)
        FillRaggruppamentoCoGe(retVal)

        Return retVal
    End Function

    ''' <summary>
    ''' Lighter load that sets only the superuser flag and the grouping data, leaving the Bp fields
    ''' at their defaults.
    ''' </summary>
    Public Shared Function GetByKeyRaggruppamentoConti(ByVal idUtente As Integer) As Utente
        Dim retVal As New Utente With {.Id = idUtente}
        FillProprietaComuni(retVal)
        FillRaggruppamentoCoGe(retVal)
        Return retVal
    End Function

    ''' <summary>
    ''' The three saves share one transaction, so a failure in the include or exclude step also
    ''' undoes the property row.
    ''' </summary>
    Public Shared Sub SalvaBp(ByVal o As Utente)
        Try
            DataContextBase.Company.StartTransaction()
            SalvaProprieta(o)
            SalvaBpInclusi(o)
            SalvaBpEsclusi(o)
            DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            ' InTransaction is checked so EndTransaction is not called when no transaction is
            ' open, for example when StartTransaction itself failed.
            If DataContextBase.Company.InTransaction Then DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            Throw New ApplicationException("Errore in salvataggio parametri.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The SAP user update and the table rewrite share one transaction, so a missing user or a
    ''' failed update rolls back the code rows too.
    ''' </summary>
    Public Shared Sub SalvaRaggruppamentoConti(ByVal o As Utente)
        Try
            DataContextBase.Company.StartTransaction()
            SalvaSapUserRaggruppamentoConti(o)
            SalvaCodiciRaggruppamentoCoGe(o)
            DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            If DataContextBase.Company.InTransaction Then DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            Throw New ApplicationException("Errore in salvataggio parametri.", ex)
        End Try
    End Sub
#End Region


#Region " Metodi statici privati "
    Private Shared Sub SalvaProprieta(ByVal o As Utente)
        Dim sql As String = ""
        Dim codice As Integer

        Try
            ' Delete-then-insert leaves at most one property row per user, and this method writes
            ' exactly one.
            sql = "DELETE FROM [@BRABENEX_USRBPPROP] WHERE U_IdUtente = " & o.Id.ToString
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Try
            codice = UserTableDM.GetMaxCodiceUT("@BRABENEX_USRBPPROP") + 1
            Dim aCode As String = String.Format("{0:00000000}", codice)

            Dim colList As String = ""
            ' The column list is fixed at U_QryGroup1 to U_QryGroup64, so the INSERT only matches
            ' when o.BpProprieta holds exactly 64 flags in column order.
            For idColTmp As Integer = 1 To 64
                colList &= ", U_QryGroup" & idColTmp.ToString
            Next

            Dim valList As String = ""
            For Each Prop As Boolean In o.BpProprieta
                ' Each flag becomes 'Y' or 'N', appended in array order so index 0 lands in
                ' U_QryGroup1.
                valList &= ", '" & IIf(Prop, "Y", "N").ToString & "'"
            Next

            sql = "INSERT INTO [@BRABENEX_USRBPPROP] (Code, Name, U_IdUtente, U_AbilitaRestrizioni, U_IncludiBpNoProp" &
                  colList & ") " & "VALUES ('" & aCode & "', '" & aCode & "', " & o.Id.ToString & ", '" & IIf(o.AbilitaRestrizioniBp, "Y", "N").ToString & "', '" & IIf(o.IncludiBpNoProprieta, "Y", "N").ToString & "'" &
                  valList & ")"
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
    End Sub

    Private Shared Sub SalvaBpInclusi(ByVal o As Utente)
        Dim sql As String = ""
        Try
            sql = "DELETE FROM [@BRABENEX_USRBPINCL] WHERE U_IdUtente = " & o.Id.ToString
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Try
            For Each bp_tmp In o.BpInclusi
                ' The code is recomputed on every pass, so each row sees the previous insert: with
                ' a maximum of 7 the rows get 00000008, then 00000009.
                Dim codice As String = String.Format("{0:00000000}", UserTableDM.GetMaxCodiceUT("@BRABENEX_USRBPINCL") + 1)
                sql = "INSERT INTO [@BRABENEX_USRBPINCL] (Code, Name, U_IdUtente, U_CardCode) VALUES ('" & codice & "', '" & codice & "', " & o.Id.ToString & ", '" & Replace(bp_tmp, "'", "''") & "')"
                B1Helper.ExecuteQuery(sql)
            Next
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
    End Sub

    Private Shared Sub SalvaBpEsclusi(ByVal o As Utente)
        Dim sql As String = ""
        Try
            sql = "DELETE FROM [@BRABENEX_USRBPESCL] WHERE U_IdUtente = " & o.Id.ToString
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Try
            ' Same delete-and-reinsert scheme as SalvaBpInclusi, applied to the exclusion table.
            For Each bp_tmp In o.BpEsclusi
                Dim codice As String = String.Format("{0:00000000}", UserTableDM.GetMaxCodiceUT("@BRABENEX_USRBPESCL") + 1)
                sql = "INSERT INTO [@BRABENEX_USRBPESCL] (Code, Name, U_IdUtente, U_CardCode) VALUES ('" & codice & "', '" & codice & "', " & o.Id.ToString & ", '" & Replace(bp_tmp, "'", "''") & "')"
                B1Helper.ExecuteQuery(sql)
            Next
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
    End Sub

    Private Shared Sub FillProprietaComuni(ByVal o As Utente)
        o.IsSuperuser = LoggedAsSuperUser(o.Id)
    End Sub

    Private Shared Sub FillBpProprieta(ByVal o As Utente)
        ' The row count of OCQG sets the array length, so a count of 64 gives indices 0 to 63,
        ' read from U_QryGroup1 to U_QryGroup64.
        Dim sql As String = "SELECT COUNT(*) FROM ""OCQG"""
        Dim rs As SAPbobsCOM.Recordset
        Dim Prop(-1) As Boolean

        Try
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ReDim Prop(CInt(rs.Fields.Item(0).Value) - 1)

        sql = "SELECT * FROM ""@BRABENEX_USRBPPROP"" WHERE ""U_IdUtente"" = " & o.Id.ToString
        Try
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' When the user has no saved row, every flag stays False and the two Boolean settings keep
        ' the values the new Utente already had.
        If Not rs.EoF Then
            o.AbilitaRestrizioniBp = (rs.Fields.Item("U_AbilitaRestrizioni").Value.ToString = "Y")
            o.IncludiBpNoProprieta = (rs.Fields.Item("U_IncludiBpNoProp").Value.ToString = "Y")
            For idxColonna As Integer = 0 To Prop.Length - 1
                ' Index idxColonna maps to column number idxColonna + 1.
                Prop(idxColonna) = (rs.Fields.Item("U_QryGroup" & (idxColonna + 1).ToString).Value.ToString = "Y")
            Next
        End If
        o.BpProprieta = Prop
    End Sub

    Private Shared Sub FillBpInclusi(ByVal o As Utente)
        Dim BpList As New List(Of String)
        Dim sql As String = "SELECT * FROM ""@BRABENEX_USRBPINCL"" WHERE ""U_IdUtente"" = " & o.Id.ToString
        Dim rs As SAPbobsCOM.Recordset
        Try
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' Codes are collected in recordset order, and any repeats are kept.
        Do While Not rs.EoF
            BpList.Add(rs.Fields.Item("U_CardCode").Value.ToString)
            rs.MoveNext()
        Loop
        o.BpInclusi = BpList
    End Sub

    Private Shared Sub FillBpEsclusi(ByVal o As Utente)
        Dim BpList As New List(Of String)
        Dim sql As String = "SELECT * FROM ""@BRABENEX_USRBPESCL"" WHERE ""U_IdUtente"" = " & o.Id.ToString
        Dim rs As SAPbobsCOM.Recordset
        Try
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Do While Not rs.EoF
            BpList.Add(rs.Fields.Item("U_CardCode").Value.ToString)
            rs.MoveNext()
        Loop
        o.BpEsclusi = BpList
    End Sub

    ''' <summary>
    ''' Builds the allowed set in four steps: Bp matching any of the user's active properties, then
    ''' Bp with no property at all if requested, then forced inclusions, and finally forced
    ''' exclusions. Because exclusions are applied last, a code in both lists ends up absent.
    ''' </summary>
    Private Shared Function GetBpConsentiti(ByVal o As Utente) As List(Of String)
        Dim BpList As New List(Of String)
        Dim qTmp As String
        Dim rs As SAPbobsCOM.Recordset

        'Esecuzione di 4 query diverse: prima per i Bp nei gruppi del utente, poi per
        'i Bp fuori gruppo se richiesto, poi per i Bp da includere e
        'infine per escludere i bp

        'Query per prendere i bp del utente
        Dim sqlWhere As String = ""

        Dim ProprietaUtenteAttive As Integer _
            = (From Prop As Boolean In o.BpProprieta Where Prop).Count
        ' This step is skipped when no flag is set, because an empty sqlWhere would make
        ' Substring(3) throw.
        If ProprietaUtenteAttive > 0 Then

            qTmp = "SELECT ""CardCode"" FROM ""OCRD"" WHERE "
            For idx As Integer = 0 To o.BpProprieta.Length - 1
                If o.BpProprieta(idx) Then
                    sqlWhere &= " OR " & """QryGroup" & (idx + 1).ToString & """ = 'Y'"
                End If
            Next

            ' Drops the leading " OR". With flags set at indices 1 and 4, the condition becomes
            ' "QryGroup2" = 'Y' OR "QryGroup5" = 'Y'.
            sqlWhere = sqlWhere.Substring(3)
            qTmp = qTmp & sqlWhere
            Try
                rs = B1Helper.ExecuteQuery(qTmp)
            Catch ex As Exception
                Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, qTmp)
            End Try

            Do While Not rs.EoF
                BpList.Add(rs.Fields.Item("CardCode").Value.ToString)
                rs.MoveNext()
            Loop
        End If

        Dim BpTmp As String
        ' This query requires every QryGroup column up to BpProprieta.Length to be 'N', and
        ' Substring(4) drops the leading " AND".
        If o.IncludiBpNoProprieta Then
            qTmp = "SELECT ""CardCode"" FROM ""OCRD"" WHERE "
            sqlWhere = ""
            For idx As Integer = 0 To o.BpProprieta.Length - 1
                sqlWhere &= " AND ""QryGroup" & (idx + 1).ToString & """ = 'N'"
            Next

            sqlWhere = sqlWhere.Substring(4)
            qTmp = qTmp & sqlWhere
            Try
                rs = B1Helper.ExecuteQuery(qTmp)
            Catch ex As Exception
                Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, qTmp)
            End Try

            If Not rs.EoF Then
                Dim Fld As SAPbobsCOM.Field = rs.Fields.Item("CardCode")
                Do While Not rs.EoF
                    BpTmp = Fld.Value.ToString
                    ' Contains keeps a code out of the list if the first query already added it.
                    If Not BpList.Contains(BpTmp) Then BpList.Add(BpTmp)
                    rs.MoveNext()
                Loop
            End If
        End If

        'Includo i Bp eccezionali
        For Each BpTmp In o.BpInclusi
            If Not BpList.Contains(BpTmp) Then BpList.Add(BpTmp)
        Next

        'Esclude i Bp eccezionali
        For Each BpTmp In o.BpEsclusi
            ' Remove drops the first matching entry, and codes not in the list are ignored.
            If BpList.Contains(BpTmp) Then BpList.Remove(BpTmp)
        Next

        Return BpList
    End Function

    ''' <summary>
    ''' The flag comes from the SAP user's U_BRABENEX_ARaggConti field and is False when no user has
    ''' key o.Id. The allowed codes are then loaded regardless.
    ''' </summary>
    Private Shared Sub FillRaggruppamentoCoGe(ByVal o As Utente)
        'Raggruppamento conti
        Dim utente As SAPbobsCOM.Users =
            CType(Common.DAL.DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers), SAPbobsCOM.Users)
        If utente.GetByKey(o.Id) Then
            o.AbilitaRestrizioniRaggruppamentoConti =
                IIf(utente.UserFields.Fields.Item("U_BRABENEX_ARaggConti").Value.ToString = "Y", True, False)
        Else
            o.AbilitaRestrizioniRaggruppamentoConti = False
        End If

        FillCodiciRaggruppamentoCoGeConsentiti(o)
    End Sub

    Private Shared Sub FillCodiciRaggruppamentoCoGeConsentiti(ByVal o As Utente)
        Dim sql As String = ""
        Dim rs As SAPbobsCOM.Recordset
        Dim codici As New List(Of String)

        sql = "SELECT * FROM ""@BRABENEX_USRRAGPCON"" WHERE ""U_IdUtente"" = " & o.Id.ToString
        Try
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Do While Not rs.EoF
            ' Each row contributes one grouping code, in recordset order.
            codici.Add(rs.Fields.Item("U_CodRaggConto").Value.ToString)
            rs.MoveNext()
        Loop

        o.CodiciRaggruppamentoContiConsentiti = codici
    End Sub

    ''' <summary>
    ''' Writes 'Y' or 'N' to the user field and calls Update. A nonzero return throws with the DI
    ''' API's last error code and description, and a missing user also throws, so the caller's
    ''' transaction is rolled back.
    ''' </summary>
    Private Shared Sub SalvaSapUserRaggruppamentoConti(ByVal o As Utente)
        Dim utente As SAPbobsCOM.Users =
            CType(Common.DAL.DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers), SAPbobsCOM.Users)
        If utente.GetByKey(o.Id) Then
            utente.UserFields.Fields.Item("U_BRABENEX_ARaggConti").Value =
                IIf(o.AbilitaRestrizioniRaggruppamentoConti, "Y", "N")
            If utente.Update <> 0 Then _
                Throw New ApplicationException("Errore durante il salvataggio del utente di SAP: " &
                                               Common.DAL.DataContextBase.Company.GetLastErrorCode & " " &
                                               Common.DAL.DataContextBase.Company.GetLastErrorDescription)
        Else
            Throw New ApplicationException("Utente SAP non trovato.")
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the user's allowed grouping codes by deleting them all and inserting one row per
    ''' entry of CodiciRaggruppamentoContiConsentiti, so an empty list leaves none.
    ''' </summary>
    Private Shared Sub SalvaCodiciRaggruppamentoCoGe(ByVal o As Utente)
        Dim sql As String = ""
        Dim codici As IList(Of String) = o.CodiciRaggruppamentoContiConsentiti

        Try
            sql = "DELETE FROM ""@BRABENEX_USRRAGPCON"" WHERE ""U_IdUtente"" = " & o.Id.ToString
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        Try
            For Each codiceTmp As String In codici
                ' Each row asks UserTableDM.GetNextCodice for its own key, unlike the max-plus-one
                ' formatting used by the Bp tables.
                Dim aCode As String = UserTableDM.GetNextCodice("@BRABENEX_USRRAGPCON")
                sql = "INSERT INTO ""@BRABENEX_USRRAGPCON"" (""Code"", ""Name"", ""U_IdUtente"", ""U_CodRaggConto"") " &
                      "VALUES ('" & aCode & "', '" & aCode & "', " & o.Id.ToString & ", '" & Replace(codiceTmp, "'", "''") & "')"
                B1Helper.ExecuteQuery(sql)
            Next
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try
    End Sub

#End Region

End Class
