' Creates the add-on's user query category, named by DbUpgraderConst.RING_QUERY_CATEGORY_DESC. The
' new code is kept in _RingQueryCategory, and later steps find the same category again by its
' name.
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1004

    Private Shared _RingQueryCategory As Integer
    Private Shared _DescContoDocServQry As Integer

    Public Shared Sub Upgrade()

        _RingQueryCategory = CreaCategoriaQuery()

    End Sub

    Private Shared Function CreaCategoriaQuery() As Integer

        Dim rc As Integer

        Dim qryCat As SAPbobsCOM.QueryCategories

        qryCat = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories), SAPbobsCOM.QueryCategories)

        Try

            With qryCat
                .Name = DbUpgraderConst.RING_QUERY_CATEGORY_DESC
                .Permissions = "YYYYYYYYYYYYYYY"

                ' A nonzero Add result is turned into an exception that carries the error code and
                ' description, so rc is never read after a failed Add.
                If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                                 " " & Company.GetLastErrorDescription)

                ' GetNewObjectKey returns the key of the object just added as a string; CInt turns
                ' it into the category code.
                rc = CInt(Company.GetNewObjectKey)
            End With

        Catch ex As Exception
            Throw
        Finally
            ' Runs whether Add succeeded or threw, so the COM object is released on both paths.
            ComUtils.Release(qryCat)
        End Try

        Return rc

    End Function

End Class
