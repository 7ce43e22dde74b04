''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1014

    Private Shared RingQueryCategory As Integer
    Private Shared IdQueryConaiFattAcquisto As Integer
    Private Shared IdQueryConaiNotaCreditoAcquisto As Integer

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        ' The CONAI field is removed from OPCH before the flag is created on journal entry lines.
        RimuoviConaiUF()

        CreaConaiUF()

    End Sub

    ''' <summary>
    ''' Rimuove UF conai.
    ''' </summary>
    Private Shared Sub RimuoviConaiUF()
        Common.DbUtil.RemoveUserField("OPCH", "BRABENEX_CONAI")
    End Sub

    Private Shared Sub CreaConaiUF()
        Dim validValues As New Hashtable

        validValues.Add("N", "No")
        validValues.Add("Y", "Si")

        ' The flag moves to JDT1, with "N" as default.
        Common.DbUtil.AddUserField("JDT1", "BRABENEX_CONAI", "CONAI", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "N")

    End Sub

End Class
