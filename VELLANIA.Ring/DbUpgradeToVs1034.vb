' Adds an OPCH flag that marks invoices as excludable from the spesometro. An empty value means
' not excludable and Y means excludable, with empty as the default.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1034

#Region "Methods"

    Shared Sub Upgrade()

        CreaEscludibileDaSpesometroUF()

    End Sub

    Private Shared Sub CreaEscludibileDaSpesometroUF()

        Dim oValidValues As Hashtable = New Hashtable
        oValidValues.Add("", "")
        oValidValues.Add("Y", "Escludibile (funzione 'Deseleziona documenti escludibili' di Ring)")
        DbUtil.AddUserField("OPCH", "BRABENEX_ESCLSPESOM", "Escludibile da spesometro", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "")

    End Sub

#End Region

End Class
