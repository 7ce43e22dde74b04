Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common.DAL

''' <summary>
''' Resets the company database for a fresh start (the /DbReset wizard, frmDbReset): deletes the company's
''' transactions (marketing documents and drafts, incoming and outgoing payments, journal entries and vouchers) and the records of
''' the add-on's tables, in one transaction. Master data, the add-on's objects and settings and its installation record
''' (BRABENEX_ADDONS: database version, installation and licence) stay. Each step is announced (InizioNuovaOperazione)
''' and written, with the rows it deleted, to the log file of the run (LogFile).
''' </summary>
Friend Class ServiziDbReset

    Public Shared Event InizioNuovaOperazione(operazione As String)

    Private Shared ReadOnly Documenti As String() = {"INV", "RIN", "DLN", "RDN", "RDR", "QUT", "PCH", "RPC", "PDN", "RPD", "POR", "DRF", "DPI", "DPO"}
    Private Shared ReadOnly TabelleMantenute As String() = {"BRABENEX_ADDONS", "BRABENEX_RINGPARAMS"}

    Private Shared _LogFile As String = ""

    Public Shared ReadOnly Property LogFile As String
        Get
            Return _LogFile
        End Get
    End Property

    Public Shared Sub DoDbReset()
        _LogFile = FileSystemUtils.CreaNomeFilePerCartellaTemporanea("DbReset_" & mdlMain.Company.CompanyDB & "_", "log")
        Log($"DB reset della società {mdlMain.Company.CompanyDB}, utente {mdlMain.Company.UserName}")

        mdlMain.Company.StartTransaction()
        Try
            Operazione("Eliminazione documenti")
            For Each d In Documenti
                Elimina("O" & d, d & "1", d & "6")
            Next
            Operazione("Eliminazione pagamenti")
            Elimina("ORCT", "RCT2", "OVPM", "VPM2")
            Operazione("Eliminazione registrazioni contabili")
            Elimina("OJDT", "JDT1", "OBTF", "BTF1")
            Operazione("Eliminazione dati dell'add-on")
            Elimina(TabelleAddOn().Select(Function(t) "@" & t).ToArray())

            mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
            Log("DB reset completato.")
        Catch ex As Exception
            If mdlMain.Company.InTransaction Then mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            Log("DB reset annullato: " & ex.ToString())
            Throw
        End Try
    End Sub

    Private Shared Function TabelleAddOn() As IList(Of String)
        Dim tabelle As New List(Of String)
        Dim rs = B1Helper.ExecuteQuery("SELECT ""TableName"" FROM ""OUTB"" WHERE ""TableName"" LIKE 'BRABENEX%'")
        While Not rs.EoF
            Dim nome = CStr(rs.Fields.Item(0).Value)
            If Not TabelleMantenute.Contains(nome.ToUpperInvariant()) Then tabelle.Add(nome)
            rs.MoveNext()
        End While
        ComUtils.Release(rs)
        Return tabelle
    End Function

    Private Shared Sub Elimina(ParamArray tabelle As String())
        For Each t In tabelle
            Dim rs = B1Helper.ExecuteQuery($"SELECT COUNT(*) FROM ""{t}""")
            Dim righe = CInt(rs.Fields.Item(0).Value)
            ComUtils.Release(rs)
            ComUtils.Release(B1Helper.ExecuteQuery($"DELETE FROM ""{t}"""))
            Log($"  {t}: {righe} righe eliminate")
        Next
    End Sub

    Private Shared Sub Operazione(descrizione As String)
        Log(descrizione)
        RaiseEvent InizioNuovaOperazione(descrizione & "...")
    End Sub

    Private Shared Sub Log(testo As String)
        IO.File.AppendAllText(_LogFile, $"{Date.Now:yyyy-MM-dd HH:mm:ss} {testo}{Environment.NewLine}")
    End Sub

End Class
