' Changes the valid values of the OPCH excludable-from-spesometro field: the empty entry is
' removed, N is added and Y stays.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1035

#Region "Methods"

    Shared Sub Upgrade()

        SistemaEscludibileDaSpesometroUFValues()

    End Sub

    Private Shared Sub SistemaEscludibileDaSpesometroUFValues()

        'Remove old "" entry if needed
        DbUtil.RemoveFieldValidValues("OPCH", "BRABENEX_ESCLSPESOM", "")

        'Replace "" entry with "N"
        Dim oValidValues As Hashtable = New Hashtable
        oValidValues.Add("N", "Non escludibile")
        ' Only the list of values changes; no invoice rows are updated here.
        DbUtil.AddFieldValidValues("OPCH", "BRABENEX_ESCLSPESOM", oValidValues)

    End Sub

#End Region

End Class
