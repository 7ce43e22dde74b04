Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

''' <summary>
''' The defaults of the F24 file (table @BRABENEX_VALDEF24TEL, one row). The choices are stored as
''' the enum's number.
''' </summary>
Public Class ValoriDefaultF24TelematicoDM

    ''' <summary>
    ''' The table holds at most one row because SalvaValori deletes every row before inserting its
    ''' own row with Code and Name '1'. GetValori reads whichever row comes first.
    ''' </summary>
    Const TABELLA As String = "@BRABENEX_VALDEF24TEL"

    ''' <summary>
    ''' The stored row, or ValoriDefaultF24TelematicoSconosciuto when none is stored yet.
    ''' </summary>
    Public Shared Function GetValori() As ValoriDefaultF24Telematico
        Dim sql As String = $"SELECT * FROM ""{TABELLA}"""
        Dim rs As SAPbobsCOM.Recordset
        Try
            ' rs is assigned only here. A failed query is rethrown as LastSqlException carrying
            ' the SQL text, so the lines after the Try never run with rs unset.
            rs = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
        ' An empty table gives the placeholder instance rather than Nothing. When several rows
        ' exist, only the first one returned is mapped.
        If rs.EoF Then Return ValoriDefaultF24TelematicoSconosciuto.GetInstance()
        Dim f = rs.Fields
        ' Contribuente_PeriodoImpostaAnnoSolare is True only when the stored number is exactly 1,
        ' matching the 1 or 0 that SalvaValori writes. The three enum choices go through Numero,
        ' so an empty or null column becomes 0, the enum's no-choice value that ValidaGeneraFile
        ' rejects.
        Return New ValoriDefaultF24Telematico With {
            .Progressivo = CInt(f.Item("U_Progressivo").Value),
            .Intestazione_CodiceSiaMittente = CStr(f.Item("U_Int_CodSiaMittente").Value),
            .Intestazione_CodiceSiaVeicolatore = CStr(f.Item("U_Int_CodSiaVeicolat").Value),
            .Contribuente_SecondoCodiceFiscale = CStr(f.Item("U_Contr_SecCodFisc").Value),
            .Contribuente_CodiceIdentificativo = CStr(f.Item("U_Contr_CodIdentific").Value),
            .Contribuente_PeriodoImpostaAnnoSolare = CInt(f.Item("U_Contr_PerAnnoSol").Value) = 1,
            .DomicilioFiscale_Comune = CStr(f.Item("U_DomFisc_Comune").Value),
            .DomicilioFiscale_Provincia = CStr(f.Item("U_DomFisc_Provincia").Value),
            .DomicilioFiscale_Indirizzo = CStr(f.Item("U_DomFisc_Indirizzo").Value),
            .Pagamento_IdContoBancaInternaPassiva = CInt(f.Item("U_Pag_IdBancaIntPass").Value),
            .Pagamento_Firmatario = CType(Numero(f.Item("U_Pag_Firmatario").Value), ValoriDefaultF24Telematico.EnFirmatario),
            .Pagamento_TitolarePagamento = CType(Numero(f.Item("U_Pag_TitolarePag").Value), ValoriDefaultF24Telematico.EnTitolarePagamento),
            .Pagamento_CodiceFiscaleTitolare = CStr(f.Item("U_Pag_CFTitolare").Value),
            .AttestazionePagamento_CodiceFiscaleMittente = CStr(f.Item("U_AttPag_CFMittente").Value),
            .AttestazionePagamento_AbiMittente = CStr(f.Item("U_AttPag_AbiMitt").Value),
            .AttestazionePagamento_CabMittente = CStr(f.Item("U_AttPag_CabMitt").Value),
            .AttestazionePagamento_DestinatarioStampa_Destinatario = CType(Numero(f.Item("U_DeStampa_Destin").Value), ValoriDefaultF24Telematico.EnDestinatarioStampa),
            .AttestazionePagamento_DestinatarioStampa_Denominazione = CStr(f.Item("U_DeStampa_Denominaz").Value),
            .AttestazionePagamento_DestinatarioStampa_CAP = CStr(f.Item("U_DeStampa_CAP").Value),
            .AttestazionePagamento_DestinatarioStampa_Comune = CStr(f.Item("U_DeStampa_Comune").Value),
            .AttestazionePagamento_DestinatarioStampa_Provincia = CStr(f.Item("U_DeStampa_Provincia").Value),
            .AttestazionePagamento_DestinatarioStampa_Indirizzo = CStr(f.Item("U_DeStampa_Indirizzo").Value)}
    End Function

    ''' <summary>
    ''' Replaces the stored row with v, in one transaction.
    ''' </summary>
    Public Shared Sub SalvaValori(v As ValoriDefaultF24Telematico)
        ' Text values are escaped with ToSql and quoted. Progressivo and the bank account id go in
        ' unquoted. The enum choices are written as their number inside quotes, which is the text
        ' form Numero turns back into an Integer when the row is read.
        Dim sql As String = $"INSERT INTO ""{TABELLA}"" (""Code"", ""Name"", ""U_Progressivo"", ""U_Int_CodSiaMittente"", ""U_Int_CodSiaVeicolat"", ""U_Contr_SecCodFisc"", " &
            """U_Contr_CodIdentific"", ""U_Contr_PerAnnoSol"", ""U_DomFisc_Comune"", ""U_DomFisc_Provincia"", ""U_DomFisc_Indirizzo"", ""U_Pag_IdBancaIntPass"", " &
            """U_Pag_Firmatario"", ""U_Pag_TitolarePag"", ""U_Pag_CFTitolare"", ""U_AttPag_CFMittente"", ""U_AttPag_AbiMitt"", ""U_AttPag_CabMitt"", ""U_DeStampa_Destin"", " &
            """U_DeStampa_Denominaz"", ""U_DeStampa_CAP"", ""U_DeStampa_Comune"", ""U_DeStampa_Provincia"", ""U_DeStampa_Indirizzo"") VALUES ('1', '1', " &
            $"{v.Progressivo}, '{v.Intestazione_CodiceSiaMittente.ToSql}', '{v.Intestazione_CodiceSiaVeicolatore.ToSql}', '{v.Contribuente_SecondoCodiceFiscale.ToSql}', " &
            $"'{v.Contribuente_CodiceIdentificativo.ToSql}', {If(v.Contribuente_PeriodoImpostaAnnoSolare, 1, 0)}, '{v.DomicilioFiscale_Comune.ToSql}', " &
            $"'{v.DomicilioFiscale_Provincia.ToSql}', '{v.DomicilioFiscale_Indirizzo.ToSql}', {v.Pagamento_IdContoBancaInternaPassiva}, '{CInt(v.Pagamento_Firmatario)}', " &
            $"'{CInt(v.Pagamento_TitolarePagamento)}', '{v.Pagamento_CodiceFiscaleTitolare.ToSql}', '{v.AttestazionePagamento_CodiceFiscaleMittente.ToSql}', " &
            $"'{v.AttestazionePagamento_AbiMittente.ToSql}', '{v.AttestazionePagamento_CabMittente.ToSql}', '{CInt(v.AttestazionePagamento_DestinatarioStampa_Destinatario)}', " &
            $"'{v.AttestazionePagamento_DestinatarioStampa_Denominazione.ToSql}', '{v.AttestazionePagamento_DestinatarioStampa_CAP.ToSql}', " &
            $"'{v.AttestazionePagamento_DestinatarioStampa_Comune.ToSql}', '{v.AttestazionePagamento_DestinatarioStampa_Provincia.ToSql}', " &
            $"'{v.AttestazionePagamento_DestinatarioStampa_Indirizzo.ToSql}')"
        Try
            ' The delete and the insert share one DI API transaction, so a failing insert leaves
            ' the previous row in place rather than an empty table.
            DataContextBase.Company.StartTransaction()
            B1Helper.ExecuteQuery($"DELETE FROM ""{TABELLA}""")
            B1Helper.ExecuteQuery(sql)
            DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
        Catch ex As Exception
            ' InTransaction is checked first because the exception may come from StartTransaction
            ' itself or from the commit, when no transaction is left to roll back.
            If DataContextBase.Company.InTransaction Then DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            ' The SQL attached is always the INSERT text, even when the DELETE or the transaction
            ' calls were the ones that failed.
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a field value into an Integer through its text form. Nothing or an empty string gives
    ''' 0, and "2" gives 2. Any other text that is not a number makes CInt throw, and GetValori does
    ''' not catch that.
    ''' </summary>
    Private Shared Function Numero(valore As Object) As Integer
        Dim testo As String = CStr(valore)
        Return If(String.IsNullOrEmpty(testo), 0, CInt(testo))
    End Function

End Class
