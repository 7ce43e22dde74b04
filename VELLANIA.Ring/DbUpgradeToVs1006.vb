' Adds a VAT description field to the PCH1 document lines and fills it automatically. Upgrade
' first adds the field, then finds the query category from version 1004 by name. It then creates
' two user queries that read OVTG."Name" for a VAT code taken from the open form, and finally
' binds each query as a formatted search on form "141". The query ids that the two query functions
' return are stored in shared fields and read by the formatted-search helpers, so those helpers
' must run after the query functions.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1006

    Private Shared _RingQueryCategory As Integer
    Private Shared _DescIvaDocServQry As Integer
    Private Shared _DescIvaDocArtQry As Integer

    Public Shared Sub Upgrade()

        CreaDescrizioneIvaUF()

        ' The category code is looked up by name here, because version 1004 stored it only in its
        ' own class's field.
        _RingQueryCategory = Common.DbUtil.GetQueryCategoryCode(DbUpgraderConst.RING_QUERY_CATEGORY_DESC)

        _DescIvaDocServQry = CreaDescrizioneIvaDocServizioUQ()
        _DescIvaDocArtQry = CreaDescrizioneIvaDocArticoloUQ()

        CreaDescrizioneIvaFattAcqServizioFS()
        CreaDescrizioneIvaFattAcqArticoloFS()

    End Sub

    Private Shared Function CreaDescrizioneIvaDocServizioUQ() As Integer

        ' Produces: SELECT T0."Name" FROM "OVTG" T0 WHERE T0."Code" = $[$39.57.0]. The formatted
        ' search fills the $[$39.57.0] token from item 39, column 57 of the form.
        Dim Sql As String = String.Format("SELECT T0.""{0}"" FROM ""OVTG"" T0 WHERE T0.""Code"" = $[$39.57.0]", _
                                          "Name")

        Return Common.DbUtil.AddUserQuery(_RingQueryCategory, _
                                             DbUpgraderConst.UQ_DescIvaDocServizio, _
                                             Sql)

    End Function

    Private Shared Function CreaDescrizioneIvaDocArticoloUQ() As Integer

        Dim Sql As String = String.Format("SELECT T0.""{0}"" FROM ""OVTG"" T0 WHERE T0.""Code"" = $[$38.18.0]", _
                                          "Name")

        Return Common.DbUtil.AddUserQuery(_RingQueryCategory, _
                                             DbUpgraderConst.UQ_DescIvaDocArticolo, _
                                             Sql)

    End Function

    Private Shared Sub CreaDescrizioneIvaUF()

        ' PCH1 is a system table, so the "@" prefix is not used. The field becomes the column
        ' U_BRABENEX_DESCIVA that the formatted searches below write to.
        Call DbUtil.AddUserField("PCH1", _
                                 "BRABENEX_DESCIVA", _
                                 "Descrizione IVA", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 50)

    End Sub

    Private Shared Sub CreaDescrizioneIvaFattAcqServizioFS()

        ' Item "39" and column "57" match the $[$39.57.0] token of the service query, and the
        ' target is the field's column name with the "U_" prefix.
        Call DbUtil.AddFormattedSearch("141", "39", _DescIvaDocServQry, "U_BRABENEX_DESCIVA", "57", True)

    End Sub

    Private Shared Sub CreaDescrizioneIvaFattAcqArticoloFS()

        ' This is the article-line counterpart of the call above: item "38", column "18", matching
        ' the $[$38.18.0] token in the other query.
        Call DbUtil.AddFormattedSearch("141", "38", _DescIvaDocArtQry, "U_BRABENEX_DESCIVA", "18", True)

    End Sub

End Class
