Imports VELLANIA.Common.DAL

''' <summary>
''' Data step of DB upgrade 1040: the register types S, T, Q and R give way to the reverse-charge
''' types Y and Z and to the reverse-charge category of the settlement. It runs while the old and
''' the new codes are both allowed.
''' </summary>
Public Class DbUpgradeToVs1040

    Public Shared Sub Upgrade()
        ' Intra-EU purchases (S) and purchases ex art.17 c.2 (T) become reverse-charge purchase
        ' registers, as EU transactions and as self-invoices.
        Esegui("UPDATE ""@BRABENEX_REGIVADEF"" SET ""U_Tipo"" = 'Y', ""U_CatRevChargeLiqIva"" = 'U' WHERE ""U_Tipo"" = 'S'")
        Esegui("UPDATE ""@BRABENEX_REGIVADEF"" SET ""U_Tipo"" = 'Y', ""U_CatRevChargeLiqIva"" = 'A' WHERE ""U_Tipo"" = 'T'")
        ' Sales ex art.21 c.4 (Q) and pro-rata purchases (R) become plain sales and purchase registers.
        Esegui("UPDATE ""@BRABENEX_REGIVADEF"" SET ""U_Tipo"" = 'V' WHERE ""U_Tipo"" = 'Q'")
        Esegui("UPDATE ""@BRABENEX_REGIVADEF"" SET ""U_Tipo"" = 'A' WHERE ""U_Tipo"" = 'R'")
        Esegui("UPDATE ""@BRABENEX_REGIVADEF"" SET ""U_CatRevChargeLiqIva"" = 'N' WHERE ""U_CatRevChargeLiqIva"" IS NULL")
    End Sub

    Friend Shared Sub Esegui(sql As String)
        Try
            B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in aggiornamento dati.", ex, sql)
        End Try
    End Sub

End Class
