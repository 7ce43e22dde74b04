' Extends the business partner authorization tables and adds account grouping and credit-note VAT
' searches. Upgrade adds GridItemUID to the report form-type table, then inserts two report rows
' and one lookup row. It creates an account grouping table and links an OACT field to it. Finally
' it looks up the VAT queries of version 1006 by category and name and binds them as formatted
' searches on form "181". Each insert gets its Code from the current highest Code plus one.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1008

    Private Shared _RingQueryCategory As Integer

    Public Shared Sub Upgrade()

        ' Must run before InserisciRecordAutorizzazioniBP, whose INSERT writes U_GridItemUID.
        CreaRptFormTypesUF()

        ' The grouping table is created before CreaPianoContiUF, which names it as the linked
        ' table of the new OACT field.
        CreaRaggruppamentoPianoContiUT()
        CreaPianoContiUF()

        InserisciRecordAutorizzazioniBP()

        ' Both formatted-search helpers need this code to find the queries created in version
        ' 1006.
        _RingQueryCategory = Common.DbUtil.GetQueryCategoryCode(DbUpgraderConst.RING_QUERY_CATEGORY_DESC)

        CreaDescrizioneIvaNotaCreditoAcqServizioFS()
        CreaDescrizioneIvaNotaCreditoAcqArticoloFS()

    End Sub

    Private Shared Sub CreaRptFormTypesUF()

        Call DbUtil.AddUserField("@BRABENEX_RPTFRMTYPE", _
                                 "GridItemUID", _
                                 "UID dell'item griglia", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

    End Sub

    Private Shared Sub CreaPianoContiUF()

        ' The last argument names the linked user table by its bare name, without "@".
        Call DbUtil.AddUserField("OACT", _
                                 "BRABENEX_RAGGRUPPA", _
                                 "Raggruppamento", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 8, _
                                 "BRABENEX_RAGPIANOCON")

    End Sub

    Private Shared Sub CreaRaggruppamentoPianoContiUT()

        Call DbUtil.AddUserTable("BRABENEX_RAGPIANOCON", _
                                 "Raggruppamento piano conti", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

    End Sub

    ''' <summary>
    ''' Inserts fixed rows straight through SQL. The Code and Name columns get the same eight-digit
    ''' key.
    ''' </summary>
    Private Shared Sub InserisciRecordAutorizzazioniBP()

        Dim Sql As String

        '--------------------
        'Inserisco le nuove voci di autorizzazioni
        '--------------------

        'Ordini cliente
        '----------------
        Dim key As String

        ' If the highest existing code is 7, the key is "00000008". The format pads to eight
        ' digits but does not cut longer numbers, so 123456789 would stay nine digits.
        key = (Common.DAL.UserTableDM.GetMaxCodiceUT("@BRABENEX_RPTFRMTYPE") + 1).ToString("00000000")

        Sql = String.Format( _
            "INSERT INTO ""@BRABENEX_RPTFRMTYPE"" (""Code"", ""Name"", ""U_FormType"", ""U_CardCodeColId"", ""U_GridItemUID"") VALUES ('{0}', '{0}', '20251', '8', '3')", _
            key)

        ' The query result is not read, so the returned object is released at once.
        ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(Sql))

        ' The maximum is read again after the first insert. With 7 before, the first row got
        ' "00000008" and this row gets "00000009".
        key = (Common.DAL.UserTableDM.GetMaxCodiceUT("@BRABENEX_RPTFRMTYPE") + 1).ToString("00000000")

        Sql = String.Format( _
            "INSERT INTO ""@BRABENEX_RPTFRMTYPE"" (""Code"", ""Name"", ""U_FormType"", ""U_CardCodeColId"", ""U_GridItemUID"") VALUES ('{0}', '{0}', '20252', '8', '3')", _
            key)

        ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(Sql))

        '-----------------
        'Ricerca fat. ven
        '-----------------

        key = (Common.DAL.UserTableDM.GetMaxCodiceUT("@BRABENEX_CFLFRMTYPE") + 1).ToString("00000000")

        ' The lookup table has no GridItemUID column, so this insert lists only four columns, and
        ' its CardCodeColId is the name 'CardCode' rather than a number.
        Sql = String.Format( _
            "INSERT INTO ""@BRABENEX_CFLFRMTYPE"" (""Code"", ""Name"", ""U_FormType"", ""U_CardCodeColId"") VALUES ('{0}', '{0}', '10001', 'CardCode')", _
            key)

        ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(Sql))

    End Sub

    Private Shared Sub CreaDescrizioneIvaNotaCreditoAcqServizioFS()

        ' The query id is found from the category code and the query name in DbUpgraderConst, the
        ' same name version 1006 used to create it.
        Dim queryId As Integer = DbUtil.GetQueryID(_RingQueryCategory, DbUpgraderConst.UQ_DescIvaDocServizio)

        ' Uses the same item, column and target field as version 1006's search on form "141", now
        ' on form "181".
        Call DbUtil.AddFormattedSearch("181", "39", queryId, "U_BRABENEX_DESCIVA", "57", True)

    End Sub

    Private Shared Sub CreaDescrizioneIvaNotaCreditoAcqArticoloFS()

        Dim queryId As Integer = DbUtil.GetQueryID(_RingQueryCategory, DbUpgraderConst.UQ_DescIvaDocArticolo)

        Call DbUtil.AddFormattedSearch("181", "38", queryId, "U_BRABENEX_DESCIVA", "18", True)

    End Sub

End Class
