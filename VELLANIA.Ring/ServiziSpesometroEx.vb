' Builds a fixed-width text file for a tax communication from a list of document rows: one header
' record A, one submitter record B, a run of D records carrying the documents as packed code/value
' fields, one E record of per-section row counts and a closing Z record. CreaFileSpesometro stores
' the rows in the shared _Documenti list, and Torna_SE_Quadro_Compilato and Calcola_numero_Modulo
' then read that list to set section flags and to assign module and row numbers, so both must run
' after that assignment. The rows are then walked in module/section/row order, and each field goes
' through Write_Record. Write_Record packs 24-character code/value pairs into a buffer and writes
' a D record to file number 80 when the buffer fills or a flush is forced. Every record uses one
' slot width taken from Record_Tipo_A, and FilePut places each record at the slot number held in
' iNumRec, so the number of D records can be derived from that counter at the end.
Imports PRINOFEN.Common
Imports VELLANIA.Ring.DefaultApplicazioni

'Area Memorie di lavoro
<Obsolete("Gestione spesometro non più attuale")>
Friend Class ServiziSpesometroEx

  ''' <summary>
  ''' One document row to report. The caller fills the data fields; Calcola_numero_Modulo overwrites
  ''' Modulo, Rigo and SortFile_Modulo_Quadro_Rigo for the sections it numbers, and
  ''' CreaFileSpesometro reads the other fields when it writes D records.
  ''' </summary>
  Friend Class DocumentoSpesometro
    ''' <summary>
    ''' Section code, such as "FE", "FR", "NE", "NR", "FN" or "SE". It selects the writing branch,
    ''' the per-section counters and the Torna_SE_Quadro_Compilato flags, and it forms the first two
    ''' characters of every field code.
    ''' </summary>
    Property QD As String
    ''' <summary>
    ''' Eight-digit, zero-padded module number, such as "00000002". It becomes the D record's
    ''' ProgModulo, and a change in its value between rows forces a D record flush.
    ''' </summary>
    Property Modulo As String
    ''' <summary>
    ''' Three-digit, zero-padded row inside the module, such as "004". It sits between the section
    ''' code and the field number in each field code, as in "FE004007".
    ''' </summary>
    Property Rigo As String
    ''' <summary>
    ''' Modulo &amp; QD &amp; Rigo, such as "00000001FE003". Ordering by this string groups rows by
    ''' module first, so for the numbered sections, module 1 of every section is written before
    ''' module 2 of any section.
    ''' </summary>
    Property SortFile_Modulo_Quadro_Rigo As String
    ''' <summary>
    ''' Customer key shown in the abort messages when a required tax identifier is missing.
    ''' </summary>
    Property QD_CliCod_key As String
    ''' <summary>
    ''' VAT number. When it is not blank, it is the identifier written for FE, FR and NE rows, and
    ''' NR rows and non-summary FR rows require it.
    ''' </summary>
    Property Piva As String
    ''' <summary>
    ''' Fallback identifier for FE and NE rows, used only when Piva is blank after trimming.
    ''' </summary>
    Property CFis As String
    ''' <summary>
    ''' Name written for FN and SE rows when not blank; Write_Record cuts it to 16 characters.
    ''' </summary>
    Property CliDe1 As String
    ''' <summary>
    ''' Document number, trimmed and written in FE, NE, FN and SE rows.
    ''' </summary>
    Property DNumDoc As String
    Property DTipDoc As String
    ''' <summary>
    ''' Document date, written after eight spaces, so an eight-character value fills the
    ''' 16-character value slot exactly. Longer values are cut by Write_Record.
    ''' </summary>
    Property DDatDoc As String
    ''' <summary>
    ''' Registration date, laid out the same way as DDatDoc.
    ''' </summary>
    Property DDatReg As String
    Property DNumReg As String
    Property DRigReg As String
    Property DCauReg As String
    ''' <summary>
    ''' Order in which Calcola_numero_Modulo hands out row numbers inside a section. Because LINQ
    ''' OrderBy is stable, rows that share this key keep their list order.
    ''' </summary>
    Property Sort_QD_CliCod_key_DDatDoc As String
    Property Sort_QD_NumDoc As String
    ''' <summary>
    ''' Taxable amount. Zero omits the amount field, and values above 999999 add an extra flag field
    ''' for the row.
    ''' </summary>
    Property Imp As Double
    ''' <summary>
    ''' Tax amount; a value of zero omits its field.
    ''' </summary>
    Property Iva As Double
    Property TipOpe As String
    ''' <summary>
    ''' Written trimmed for FE and FN rows when it is not blank.
    ''' </summary>
    Property NoleggioLeasing As String
    ''' <summary>
    ''' Only rows with exactly "S" are written. Any other value shows a message and skips the row,
    ''' but the row has already used up a row number.
    ''' </summary>
    Property FlagSN As String
    Property dRigaSpread As Decimal
    Property QD_sRigaSpread As String
    Property WriteFile As String
    ''' <summary>
    ''' For FR rows, "1" (after trimming) writes a summary flag instead of the VAT number, and the
    ''' row is counted in the TU total instead of FR.
    ''' </summary>
    Property Riepilogo As String
    ''' <summary>
    ''' Compared with "1" after trimming. When it matches, FE rows get flag field 006 and FR rows
    ''' get flag field 007.
    ''' </summary>
    Property Autofattura As String
    ''' <summary>
    ''' Compared with "1" without trimming. When it matches, FE rows get flag field 004 and FR rows
    ''' get flag field 005.
    ''' </summary>
    Property IvaNonEsposta As String
    ''' <summary>
    ''' Used only by FR rows, which add flag field 006 when it equals "1".
    ''' </summary>
    Property ReverseCharge As String
    ''' <summary>
    ''' FN and SE rows write it, cut to 16 characters, only when it is not blank.
    ''' </summary>
    Property Indirizzo As String
    ''' <summary>
    ''' FN and SE rows write it, cut to 16 characters, only when it is not blank.
    ''' </summary>
    Property Citta As String
    ''' <summary>
    ''' Tested only for blankness. When it is set, FN and SE rows write CodicePaeseUIC, not this
    ''' value.
    ''' </summary>
    Property Paese As String
    ''' <summary>
    ''' Defaults to empty. It is right-aligned into 16 characters, so an unset code yields an
    ''' all-space value.
    ''' </summary>
    Property CodicePaeseUIC As String = ""
    Property DataRegistrazione As Date
  End Class

  'Area variabili dichiarate
  Private Shared _Documenti As IList(Of DocumentoSpesometro)

  ''' <summary>
  ''' One non-positional field: an 8-character code (section, row, field number) and a 16-character
  ''' value, 24 characters in all within the packed D and E field area.
  ''' </summary>
  Private Structure CampiNonPosizionali
    ' ****************************************************************
    ' Struttura Che viene gestita dalla funzione Write_Record
    ' ****************************************************************
    <VBFixedString(8)> Dim Quadro As String
    <VBFixedString(16)> Dim Valore As String
  End Structure

  'Area sub e funzioni
  Private Shared Sub Calcola_numero_Modulo(ByVal sQuadro As String, ByVal iNumMaxRighiPerModulo As Integer)
    ' Numbers the rows of one section into modules of at most iNumMaxRighiPerModulo rows. With a
    ' limit of 6, seven FE rows get module 00000001 with rows 001 to 006, then module 00000002
    ' with row 001. Counting restarts for each call, so every section begins at module 1.
    Dim conta_rigo As Integer = 0
    Dim conta_modulo As Integer = 1

    ' Rows of sections never passed to this method keep whatever Modulo, Rigo and sort key the
    ' caller gave them.
    If _Documenti.Any Then
      For Each D As DocumentoSpesometro In _Documenti.Where(Function(Dc) Dc.QD = sQuadro).OrderBy(Function(Dc) Dc.Sort_QD_CliCod_key_DDatDoc)
        If conta_rigo < iNumMaxRighiPerModulo Then
          conta_rigo = conta_rigo + 1
        Else
          ' The module is full, so move to the next module and set the row to 1 rather than 0,
          ' because the current row is itself the first row of the new module.
          conta_modulo = conta_modulo + 1
          conta_rigo = 1
        End If
        D.Modulo = CStr(conta_modulo).PadLeft(8, "0"c)
        D.Rigo = CStr(conta_rigo).PadLeft(3, "0"c)
        ' Key used by the main writing loop. The numbers are left-padded, so string order matches
        ' numeric order.
        D.SortFile_Modulo_Quadro_Rigo = D.Modulo & D.QD & D.Rigo
      Next D
    End If
  End Sub

  ' ****************************************************************
  ' Memorie di lavoro
  ' ****************************************************************
  Private Structure Record_Tipo_A
    ' **** Record di Testa
    <VBFixedString(1)> Dim Tipo As String                           '01 A
    ''' <summary>
    ''' Every field is a fixed string, so the record width is the sum of the declared lengths: 1900
    ''' characters. The B, D, E and Z layouts each sum to the same 1900, which matches the slot
    ''' width that FileOpen takes from this structure.
    ''' </summary>
    <VBFixedString(14)> Dim Filler01 As String                      '02_3 Spazi
    <VBFixedString(5)> Dim CodiceFornitura As String                '15_19 NSP00
    <VBFixedString(2)> Dim TipoFornitore As String                  '20_21 Cod Rif Agenzie Entrate
    <VBFixedString(16)> Dim CodFiscaleFornitore As String           '22_37 Cod Fiscale che opera la trasmissione
    <VBFixedString(483)> Dim Filler02 As String                     '39_521 Spazi
    <VBFixedString(4)> Dim ProgInvioTelematico As String            '522_525 Spazi
    <VBFixedString(4)> Dim NumTotInviiTelematici As String          '526_529 Spazi
    <VBFixedString(100)> Dim CampoUtente01 As String                '530_629 Spazi
    <VBFixedString(1068)> Dim Filler03 As String                    '630_1697 Spazi
    <VBFixedString(200)> Dim Riservato01 As String                  '1698_1897 Riservato all'Agenzia
    <VBFixedString(1)> Dim ChrControllo As String                   '1898 di chr(65)
    <VBFixedString(2)> Dim ChrFineRiga As String                    'crcf - Chiusura riga - Cr (Carriage Return) + Lf (Line Feed)
  End Structure

  ''' <summary>
  ''' Submitter record: the company identity, the kind of submission (ordinary, replacement or
  ''' cancellation), one flag per section and the intermediary data. It is written once, as slot 2.
  ''' </summary>
  Private Structure Record_Tipo_B
    <VBFixedString(1)> Dim Tipo As String                           '1 Record B
    <VBFixedString(16)> Dim CodFisSoggObb As String
    <VBFixedString(8)> Dim ProgModulo As String
    <VBFixedString(3)> Dim Filler01 As String
    <VBFixedString(25)> Dim Filler02 As String
    <VBFixedString(20)> Dim Filler03 As String
    <VBFixedString(16)> Dim CodFisProdSoftware As String
    <VBFixedString(1)> Dim Comunic_Ordinaria As String
    <VBFixedString(1)> Dim Comunic_Sostitutiva As String
    <VBFixedString(1)> Dim Comunic_Annullamento As String
    <VBFixedString(17)> Dim Protocollo_ComSosAnn As String
    <VBFixedString(6)> Dim Protocollo_DocSosAnn As String
    <VBFixedString(1)> Dim DatiAggregati As String
    <VBFixedString(1)> Dim DatiAnalitici As String
    ''' <summary>
    ''' Section flags. Torna_SE_Quadro_Compilato sets each one to "1" or "0", except QD_TA, which is
    ''' fixed at "1".
    ''' </summary>
    <VBFixedString(1)> Dim QD_FA As String
    <VBFixedString(1)> Dim QD_SA As String
    <VBFixedString(1)> Dim QD_BL As String
    <VBFixedString(1)> Dim QD_FE As String
    <VBFixedString(1)> Dim QD_FR As String
    <VBFixedString(1)> Dim QD_NE As String
    <VBFixedString(1)> Dim QD_NR As String
    <VBFixedString(1)> Dim QD_DF As String
    <VBFixedString(1)> Dim QD_FN As String
    <VBFixedString(1)> Dim QD_SE As String
    <VBFixedString(1)> Dim QD_TU As String
    <VBFixedString(1)> Dim QD_TA As String
    <VBFixedString(11)> Dim PartitaIVA As String
    <VBFixedString(6)> Dim CodAttivita_ATECO As String
    <VBFixedString(12)> Dim Telefono_Pref_Numero As String
    <VBFixedString(12)> Dim Fax_Pref_Numero As String
    <VBFixedString(50)> Dim Indirizzo_eMail As String
    <VBFixedString(24)> Dim Cognome As String
    <VBFixedString(20)> Dim Nome As String
    <VBFixedString(1)> Dim Sesso As String
    <VBFixedString(8)> Dim DataNascita As String                    'gg mm aaaa
    <VBFixedString(40)> Dim ComuneNascita As String
    <VBFixedString(2)> Dim ProvinciaNascita As String
    <VBFixedString(60)> Dim Denominazione As String
    <VBFixedString(4)> Dim AnnoRiferimento As String                'Anno in corso di fornitura
    <VBFixedString(2)> Dim MeseTrim_Riferimento As String           '00 Nel nostro caso
    <VBFixedString(16)> Dim SogCom_CodFiscale As String
    <VBFixedString(2)> Dim SogCom_CodCarica As String
    <VBFixedString(8)> Dim SogCom_DataInizioProcedura As String     'gg mm aaaa
    <VBFixedString(8)> Dim SogCom_DataFineProcedura As String       'gg mm aaaa
    <VBFixedString(24)> Dim SogCom_Cognome As String
    <VBFixedString(20)> Dim SogCom_Nome As String
    <VBFixedString(1)> Dim SogCom_Sesso As String
    <VBFixedString(8)> Dim SogCom_DataNascita As String             'gg mm aaaa
    <VBFixedString(40)> Dim SogCom_ComuneNascita As String
    <VBFixedString(2)> Dim SogCom_Provincia_Nascita As String
    <VBFixedString(60)> Dim SogCom_Denominazione As String
    <VBFixedString(16)> Dim ImpTraTel_CodFisIntermed As String
    <VBFixedString(5)> Dim ImpTraTel_NumCAF As String
    <VBFixedString(1)> Dim ImpTraViaTelCom As String
    <VBFixedString(1)> Dim Filler04 As String
    <VBFixedString(8)> Dim ImpTraDataImpegno As String              'gg mm aaaa
    <VBFixedString(1258)> Dim Filler05 As String
    <VBFixedString(20)> Dim Riservato01 As String
    <VBFixedString(18)> Dim Filler06 As String
    <VBFixedString(1)> Dim ChrControllo As String                   '559 di chr(65)
    <VBFixedString(2)> Dim ChrFineRiga As String                    'Chiusura riga - Cr (Carriage Return) + Lf (Line Feed)
  End Structure

  ''' <summary>
  ''' Data record: a common prefix of company code, module number and software code, then 1800
  ''' characters of packed 24-character fields filled by Write_Record, which is 1800 / 24 = 75
  ''' fields at most.
  ''' </summary>
  Private Structure Record_Tipo_D
    <VBFixedString(1)> Dim Tipo As String
    <VBFixedString(16)> Dim CodFisSoggObb As String
    <VBFixedString(8)> Dim ProgModulo As String
    <VBFixedString(3)> Dim Filler01 As String
    <VBFixedString(25)> Dim Filler02 As String
    <VBFixedString(20)> Dim Filler03 As String
    <VBFixedString(16)> Dim CodFisProdSoftware As String
    <VBFixedString(1800)> Dim QD As String
    <VBFixedString(8)> Dim Filler04 As String
    <VBFixedString(1)> Dim ChrControllo As String
    <VBFixedString(2)> Dim ChrFineRiga As String
    'I18 Indirizzo
    'I19 Civico
    'I20 CAP
  End Structure

  ''' <summary>
  ''' Same layout as Record_Tipo_D. It is written once, holding the per-section row counts under
  ''' section code TA.
  ''' </summary>
  Private Structure Record_Tipo_E
    <VBFixedString(1)> Dim Tipo As String
    <VBFixedString(16)> Dim CodFisSoggObb As String
    <VBFixedString(8)> Dim ProgModulo As String
    <VBFixedString(3)> Dim Filler01 As String
    <VBFixedString(25)> Dim Filler02 As String
    <VBFixedString(20)> Dim Filler03 As String
    <VBFixedString(16)> Dim CodFisProdSoftware As String
    <VBFixedString(1800)> Dim QD As String
    <VBFixedString(8)> Dim Filler04 As String
    <VBFixedString(1)> Dim ChrControllo As String
    <VBFixedString(2)> Dim ChrFineRiga As String
  End Structure

  ''' <summary>
  ''' Trailer record with the count of each record type; only the D count is computed, and the
  ''' others are fixed.
  ''' </summary>
  Private Structure Record_Tipo_Z
    <VBFixedString(1)> Dim Tipo As String                           '01 Z
    <VBFixedString(14)> Dim Filler01 As String                      '02_15 Spazi
    <VBFixedString(9)> Dim NumRecord_B As String                    '16_24 Numero record B - Sarà 000000001 per forza
    <VBFixedString(9)> Dim NumRecord_C As String                    '25_33 Numero record C - Sarà 000000000 per forza
    <VBFixedString(9)> Dim NumRecord_D As String                    '34_42 Numero record D
    <VBFixedString(9)> Dim NumRecord_E As String                    '43_51 Numero record E - Sarà 000000001 per forza
    <VBFixedString(1846)> Dim Filler02 As String                    '52_2887 Spazi
    <VBFixedString(1)> Dim ChrControllo As String                   '2888 di chr(65)
    <VBFixedString(2)> Dim ChrFineRiga As String                    'crcf - Chiusura riga - Cr (Carriage Return) + Lf (Line Feed)
  End Structure

  ''' <summary>
  ''' Writes the file in a fixed order: header A, submitter B, D records for the rows with FlagSN
  ''' "S", the E record of counts and the Z trailer, then shows a message with per-section totals. A
  ''' missing identifier shows a message and closes the file, leaving only the records written so
  ''' far. The individual-company flag closes the file and throws.
  ''' </summary>
  Public Shared Sub CreaFileSpesometro(ByVal sFileDestinazione As String,
                                       ByVal docs As IList(Of DocumentoSpesometro),
                                     ByVal tipoFornitore As String,
                                     ByVal RagioneSociale As String,
                                     ByVal codiceFiscaleAzienda As String,
                                     ByVal codFisProduttoreSoftware As String,
                                     ByVal tipoInvio As String,
                                     ByVal partitaIvaAzienda As String,
                                     ByVal codAttivitaAteco As String,
                                     ByVal telefono As String,
                                     ByVal fax As String,
                                     ByVal email As String,
                                     ByVal impresaIndividuale As Boolean,
                                     ByVal annoRiferimento As Integer,
                                     ByVal consuCodFis As String,
                                     ByVal consuCAF As String,
                                     ByVal impegno As String,
                                     ByVal consuDataImp As String,
                                     ByVal NumDichTelSosAnn As String,
                                     ByVal NumDichAttrSosAnn As String)

    ' *** Dichiarazione Variabili
    Dim iNumReRec As Integer
    Dim iNumReprgFile As Integer
    Dim sq As String = ""
    Dim RTA_CodFornitura As String = ""
    Dim RTB_CodFisSoggObb As String = ""
    Dim RTE_CodFisSoggObb As String = ""
    Dim RTE_ProgModulo As String = ""

    Dim RTB_ProgModulo As String = ""
    Dim RTB_QD As String = ""
    Dim xCodFisFornitore As String = ""
    Dim xDatReg As String = ""
    'Gestione Paese UIC - Test Agenzia Entrate
    Dim xCodPaeseUIC As String = ""

    Dim RTB_CliCodKey As String = ""

    Dim QD_QDOld As String = ""
    Dim QD_ModuloOld As String = ""

    ' Rows written per section, reported in the E record. FR summary rows are counted in
    ' xrighiInTU instead of xrighiInFR.
    Dim xrighiInFE As Integer = 0
    Dim xrighiInFR As Integer = 0
    Dim xrighiInNE As Integer = 0
    Dim xrighiInNR As Integer = 0
    Dim xrighiInDF As Integer = 0
    Dim xrighiInFN As Integer = 0
    Dim xrighiInSE As Integer = 0
    Dim xrighiInTU As Integer = 0

    ' Running amount totals per section. They are shown only in the final message box and are not
    ' written to the file.
    Dim xTotaleImponibileFE As Double = 0
    Dim xTotaleivaFE As Double = 0
    Dim xTotaleImponibileFR As Double = 0
    Dim xTotaleivaFR As Double = 0
    Dim xTotaleImponibileNE As Double = 0
    Dim xTotaleivaNE As Double = 0
    Dim xTotaleImponibileNr As Double = 0
    Dim xTotaleivaNR As Double = 0
    Dim xTotaleImponibileFN As Double = 0
    Dim xTotaleivaFN As Double = 0
    Dim xTotaleImponibileSE As Double = 0
    Dim xTotaleivaSE As Double = 0

    ' Record buffers reused for every write. RTD keeps its prefix fields between calls, so
    ' Write_Record can flush it with the module number last set by the loop.
    Dim RTA As New Record_Tipo_A              ' Dichiarazione struttura - Record di Testa La struttura che servirà poi all'utenza
    Dim RTB As New Record_Tipo_B              ' Dichiarazione struttura - Record di bODY
    Dim RTD As New Record_Tipo_D              ' Dichiarazione struttura - Record di bODY
    Dim RTE As Record_Tipo_E              ' Dichiarazione struttura - Record di bODY
    Dim RTZ As Record_Tipo_Z              ' Dichiarazione struttura - Record di Fine File La struttura che servirà poi all'utenza
    Dim TRD As New CampiNonPosizionali ' Dichiarazione struttura - Campi non posizionali
    ' Slot number of the last record written. Each write increments it first, so A lands in slot 1
    ' and B in slot 2.
    Dim iNumRec As Integer = 0

    ' Packed fields of the D record being built. It is passed by reference to Write_Record, which
    ' appends to it and flushes it.
    Dim StmpQD As String = ""
    Dim iNumTotaleRecordD As Integer = 0
    Dim fe_riepilogo As Double = 0, fe_riepilogo_corrispettivi_ivati As Double = 0

    'Variabili Utili per importi
    Dim IMP_BL_fe As Double = 0, iva_BL_fe As Double = 0, IMP_BL_fr As Double = 0, iva_BL_fr As Double = 0
    Dim IMP_BL_ne As Double = 0, iva_BL_ne As Double = 0, IMP_BL_nr As Double = 0, iva_BL_nr As Double = 0
    Dim IMP_BL_fn As Double = 0, iva_BL_fn As Double = 0, IMP_BL_se As Double = 0, iva_BL_se As Double = 0
    ' This must be set before Torna_SE_Quadro_Compilato and Calcola_numero_Modulo run, because
    ' both read this shared list. Calcola_numero_Modulo also writes its numbering back into these
    ' same objects.
    _Documenti = docs

    ' *** 1. Inizializzazione parametri record e creazione file work
    If Dir(sFileDestinazione) <> "" Then Kill(sFileDestinazione)

    ' Opens a random-access file whose slot width is Len(RTA). Any existing file was deleted just
    ' above, because random mode writes slots into an existing file without shortening it.
    ' Write_Record also writes to file number 80 without opening it, so the file must stay open
    ' while it is called.
    FileOpen(80, sFileDestinazione, OpenMode.Random, , , Len(RTA))
    iNumReRec += 1
    iNumReprgFile += 1
    ' **** Record di Testa
    RTA.Tipo = "A"
    RTA.Filler01 = "".PadRight(14)
    RTA.CodiceFornitura = "NSP00".PadRight(5)
    RTA.TipoFornitore = tipoFornitore.PadRight(2)

    ' Transmitting tax code: "1" takes the intermediary's code, and "2" takes the company's own
    ' code.
    If impegno = "1" Then
      RTA.CodFiscaleFornitore = Trim(consuCodFis).PadRight(16)    'Agente Trasmissione
    ElseIf impegno = "2" Then
      RTA.CodFiscaleFornitore = Trim(codiceFiscaleAzienda).PadRight(16)    'Agente Trasmissione
    End If

    RTA.Filler02 = "".PadRight(483)
    RTA.ProgInvioTelematico = "0000"
    RTA.NumTotInviiTelematici = "0000"
    RTA.CampoUtente01 = "".PadRight(100)
    RTA.Filler03 = "".PadRight(1068)
    RTA.Riservato01 = "".PadRight(200)
    RTA.ChrControllo = "A"
    ' CR+LF ends each fixed-width slot, so the records read as text lines.
    RTA.ChrFineRiga = Chr(13) & Chr(10)
    ' **** Scrittura record di testa
    iNumRec += 1
    ' Header record, written to slot 1.
    FilePut(80, RTA, iNumRec)
    ' **** Record di header per la fornitura
    RTB.Tipo = "B"
    RTB.CodFisSoggObb = Trim(codiceFiscaleAzienda).PadRight(16)
    RTB.ProgModulo = "00000001"
    RTB.Filler01 = "".PadRight(3)
    RTB.Filler02 = "".PadRight(25)
    RTB.Filler03 = "".PadRight(20)
    RTB.CodFisProdSoftware = Trim(codFisProduttoreSoftware).PadRight(16)
    ' tipoInvio "0" is an ordinary submission with zeroed protocol numbers. "1" and "2" set the
    ' replacement or cancellation flag and carry the earlier protocol numbers left-padded with
    ' zeros, so "123" becomes "00000000000000123" in 17 characters.
    If tipoInvio = "0" Then                                                        ' Comunicazione Ordinaria
      RTB.Comunic_Ordinaria = "1"
      RTB.Comunic_Sostitutiva = "0"
      RTB.Comunic_Annullamento = "0"
      RTB.Protocollo_ComSosAnn = "00000000000000000"
      RTB.Protocollo_DocSosAnn = "000000"
    ElseIf tipoInvio = "1" Then                                                    ' Comunicazione Sostitutiva
      RTB.Comunic_Ordinaria = "0"
      RTB.Comunic_Sostitutiva = "1"
      RTB.Comunic_Annullamento = "0"
      RTB.Protocollo_ComSosAnn = NumDichTelSosAnn.PadLeft(17, "0"c)
      RTB.Protocollo_DocSosAnn = NumDichAttrSosAnn.PadLeft(6, "0"c)
    ElseIf tipoInvio = "2" Then                                                    ' Comunicazione Annullamento
      RTB.Comunic_Ordinaria = "0"
      RTB.Comunic_Sostitutiva = "0"
      RTB.Comunic_Annullamento = "1"
      RTB.Protocollo_ComSosAnn = NumDichTelSosAnn.PadLeft(17, "0"c)
      RTB.Protocollo_DocSosAnn = NumDichAttrSosAnn.PadLeft(6, "0"c)
    End If
    RTB.DatiAggregati = "0"
    RTB.DatiAnalitici = "1"
    ' Each flag is "1" when any row has that section code, whether or not its FlagSN is "S".
    RTB.QD_FA = Torna_SE_Quadro_Compilato("FA")
    RTB.QD_SA = Torna_SE_Quadro_Compilato("SA")
    RTB.QD_BL = Torna_SE_Quadro_Compilato("BL")
    RTB.QD_FE = Torna_SE_Quadro_Compilato("FE")
    RTB.QD_FR = Torna_SE_Quadro_Compilato("FR")
    RTB.QD_NE = Torna_SE_Quadro_Compilato("NE")
    RTB.QD_NR = Torna_SE_Quadro_Compilato("NR")
    RTB.QD_DF = Torna_SE_Quadro_Compilato("DF")
    RTB.QD_FN = Torna_SE_Quadro_Compilato("FN")
    RTB.QD_SE = Torna_SE_Quadro_Compilato("SE")
    RTB.QD_TU = Torna_SE_Quadro_Compilato("TU")
    RTB.QD_TA = "1"
    RTB.PartitaIVA = Trim(partitaIvaAzienda).PadRight(11)
    RTB.CodAttivita_ATECO = Trim(codAttivitaAteco).PadRight(6)
    RTB.Telefono_Pref_Numero = telefono.PadRight(12)
    RTB.Fax_Pref_Numero = fax.PadRight(12)
    RTB.Indirizzo_eMail = email.PadRight(50)
    ' Only non-individual companies are handled. The file is closed before throwing, and at this
    ' point it holds only the header record.
    If impresaIndividuale Then
      ' Impresa individuale
      FileClose(80)
      Throw New ApplicationException("Impresa individuale non gestita!")
    Else
      ' Persone Giuridiche
      RTB.Cognome = "".PadRight(24)
      RTB.Nome = "".PadRight(20)
      RTB.Sesso = "".PadRight(1)
      RTB.DataNascita = "00000000"
      RTB.ComuneNascita = "".PadRight(40)
      RTB.ProvinciaNascita = "".PadRight(2)
      ' Company name, upper-cased, goes into the 60-character name field.
      RTB.Denominazione = UCase(RagioneSociale).PadRight(60)
    End If
    ' Year left-padded with zeros to four digits.
    RTB.AnnoRiferimento = CStr(annoRiferimento).PadLeft(4, "0"c)
    RTB.MeseTrim_Riferimento = "".PadRight(2)
    RTB.SogCom_CodFiscale = "".PadRight(16)
    RTB.SogCom_CodCarica = "00"
    RTB.SogCom_DataInizioProcedura = "00000000"
    RTB.SogCom_DataFineProcedura = "00000000"
    RTB.SogCom_Cognome = "".PadRight(24)
    RTB.SogCom_Nome = "".PadRight(20)
    RTB.SogCom_Sesso = "".PadRight(1)
    RTB.SogCom_DataNascita = "00000000"
    RTB.SogCom_ComuneNascita = "".PadRight(40)
    RTB.SogCom_Provincia_Nascita = "".PadRight(2)
    RTB.SogCom_Denominazione = "".PadRight(60)
    'Impegno a trasmettere da parte di intermediari abilitati alla trasmissione telematica
    RTB.ImpTraTel_CodFisIntermed = Trim(consuCodFis).PadRight(16)
    ' A blank CAF number becomes five zeros. Otherwise it is padded on the right with zeros, so
    ' "12" becomes "12000".
    If Trim(consuCAF) = "" Then
      RTB.ImpTraTel_NumCAF = "00000"
    Else
      RTB.ImpTraTel_NumCAF = Trim(consuCAF).PadRight(5, "0"c)
    End If
    RTB.ImpTraViaTelCom = impegno.PadRight(1)
    RTB.Filler04 = "".PadRight(1)
    ' Commitment date: a blank value becomes eight zeros; otherwise it is right-padded with zeros
    ' to eight characters.
    If Trim(consuDataImp) = "" Then
      RTB.ImpTraDataImpegno = "00000000"
    Else
      RTB.ImpTraDataImpegno = consuDataImp.PadRight(8, "0"c)
    End If
    RTB.Filler05 = "".PadRight(1258)
    RTB.Riservato01 = "".PadRight(20)
    RTB.Filler06 = "".PadRight(18)

    RTB.ChrControllo = "A"
    RTB.ChrFineRiga = Chr(13) & Chr(10)
    ' **** Scrittura record di inizio fornitura
    iNumRec += 1
    ' Slot 2. From here on, every record up to the E record is a D record.
    FilePut(80, RTB, iNumRec)

    '***** Sorting per record D
    Calcola_numero_Modulo("FE", 6)
    Calcola_numero_Modulo("FR", 6)
    Calcola_numero_Modulo("NE", 10)
    Calcola_numero_Modulo("NR", 10)
    Calcola_numero_Modulo("DF", 10)
    Calcola_numero_Modulo("FN", 3)
    Calcola_numero_Modulo("SE", 3)
    Calcola_numero_Modulo("TU", 3)

    ' *** Impostazioni iniziali
    If _Documenti.Any Then
      xrighiInFE = 0
      xrighiInFR = 0
      xrighiInNE = 0
      xrighiInNR = 0
      xrighiInDF = 0
      xrighiInFN = 0
      xrighiInSE = 0
      xrighiInTU = 0

      xTotaleImponibileFE = 0
      xTotaleivaFE = 0
      xTotaleImponibileFR = 0
      xTotaleivaFR = 0
      xTotaleImponibileNE = 0
      xTotaleivaNE = 0
      xTotaleImponibileNr = 0
      xTotaleivaNR = 0
      xTotaleImponibileFN = 0
      xTotaleivaFN = 0
      xTotaleImponibileSE = 0
      xTotaleivaSE = 0

      QD_ModuloOld = ""
      RTB_CliCodKey = ""
      QD_QDOld = ""
      StmpQD = ""

      ' Module-major order: for example 00000001FE001 to 006, then 00000001FR001 onward, then
      ' 00000002FE001. Each module's D records therefore hold every section that shares that
      ' module number.
      For Each D As DocumentoSpesometro In _Documenti.OrderBy(Function(Dc) Dc.SortFile_Modulo_Quadro_Rigo)
        ' Rows without "S" are announced and skipped. This leaves a gap in their section's row
        ' numbers, because numbering has already counted them.
        If D.FlagSN = "S" Then

          ' Module boundary. The buffer holding the previous module is written with a forced put
          ' before RTD.ProgModulo is switched below, so that record keeps the old module number.
          ' The empty TRD is not stored, because a forced put only writes the current buffer.
          If Not Trim(QD_ModuloOld) = "" And Not QD_ModuloOld = D.Modulo Then
            TRD.Quadro = ""
            TRD.Valore = ""
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=True)
            ' Write_Record does not clear the buffer after a forced put, so it is cleared here.
            StmpQD = ""
          End If
          QD_ModuloOld = D.Modulo
          ' The prefix fields are refilled for every row; ProgModulo changes value only when the
          ' module changes.
          RTD.Tipo = "D"
          RTD.CodFisSoggObb = Trim(codiceFiscaleAzienda).PadRight(16)
          RTD.ProgModulo = D.Modulo.PadRight(8)
          RTD.Filler01 = "".PadRight(3)
          RTD.Filler02 = "".PadRight(25)
          RTD.Filler03 = "".PadRight(20)
          RTD.CodFisProdSoftware = Trim(codFisProduttoreSoftware).PadRight(16)

          ' FE fields: identifier (001 for a VAT number, 002 for a tax code), optional flags 004
          ' to 006, dates 007 and 008, number 009, amounts 010 and 011 when non-zero, and flag 012
          ' for taxable amounts above 999999.
          If D.QD = "FE" Then
            sq = "FE"
            xrighiInFE = xrighiInFE + 1
            'questa E' lova per forza qui; per il FE sottointeso non va ripetuto
            If Not Trim(D.Piva) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "001"
              TRD.Valore = Trim(D.Piva)
            ElseIf Not D.CFis = "" Then
              TRD.Quadro = sq + (D.Rigo) & "002"
              TRD.Valore = Trim(D.CFis)
            Else
              MsgBox("Cliente senza PIva e CFiscale -> " & D.QD_CliCod_key, MsgBoxStyle.Critical)
              FileClose(80)
              Exit Sub
            End If
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            If D.IvaNonEsposta = "1" Then
              TRD.Quadro = sq + (D.Rigo) & "004"
              ' A flag value is 15 spaces and "1", which right-aligns the flag in the 16-character
              ' value.
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            'nolo/leasing
            If Not Trim(D.NoleggioLeasing) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "005"
              TRD.Valore = Trim(D.NoleggioLeasing)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            'auto
            If Trim(D.Autofattura) = "1" Then
              TRD.Quadro = sq + (D.Rigo) & "006"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            TRD.Quadro = sq + (D.Rigo) & "007"
            ' Eight spaces plus an eight-character date right-aligns the date in 16 characters.
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "008"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "009"
            TRD.Valore = Trim(D.DNumDoc)
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "010"
              ' Str$ gives a leading space for positive values and always uses a period as the
              ' decimal mark. Right(16 spaces & text, 16) then right-aligns it: 1250.5 becomes "
              ' 1250.5", written after nine more spaces.
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "011"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' The large-amount flag is keyed on Imp only. The same test appears in every section
            ' branch, each with its own field number.
            If D.Imp > 999999 Then  '<<<< 02/01/2013 -> Imp senza Iva
              TRD.Quadro = sq + (D.Rigo) & "012"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' The totals include every written FE row, zero amounts included, and they feed only
            ' the final message.
            xTotaleImponibileFE = xTotaleImponibileFE + D.Imp '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaFE = xTotaleivaFE + D.Iva
          ElseIf D.QD = "FR" Then
            sq = "FR"
            If Trim(D.Riepilogo) = "1" Then
              xrighiInTU = xrighiInTU + 1
              TRD.Quadro = sq + (D.Rigo) & "002"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            Else
              xrighiInFR = xrighiInFR + 1
              ' ** Questa va solo all'inizio del cliente
              If Not Trim(D.Piva) = "" Then
                TRD.Quadro = sq + (D.Rigo) & "001"
                TRD.Valore = Trim(D.Piva)
              Else
                ' A missing VAT number on a non-summary FR row ends the run, as in the FE case.
                MsgBox("Fornitore senza PIva -> " & D.QD_CliCod_key, MsgBoxStyle.Critical)
                FileClose(80)
                Exit Sub
              End If
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' Both FR variants then write dates 003 and 004, optional flags 005 to 007, amounts
            ' 008 and 009, and flag 010.
            TRD.Quadro = sq + (D.Rigo) & "003"
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            'Inizio Fine Periodo
            TRD.Quadro = sq + (D.Rigo) & "004"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            If D.IvaNonEsposta = "1" Then
              TRD.Quadro = sq + (D.Rigo) & "005"
              TRD.Valore = (New String(" "c, 15)) & "1"
              ' **********************************
              ' 01/02/2014 - Iva Non Esposta
              ' **********************************
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.ReverseCharge = "1" Then
              TRD.Quadro = sq + (D.Rigo) & "006"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Trim(D.Autofattura) = "1" Then
              TRD.Quadro = sq + (D.Rigo) & "007"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "008"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "009"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.Imp > 999999 Then '<<<< 02/01/2013
              TRD.Quadro = sq + (D.Rigo) & "010"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            xTotaleImponibileFR = xTotaleImponibileFR + D.Imp   '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaFR = xTotaleivaFR + D.Iva
            ' ***
          ElseIf D.QD = "NE" Then
            sq = "NE"
            xrighiInNE = xrighiInNE + 1
            'questa E' lova per forza qui; per il NE sottointeso non va ripetuto
            If Not Trim(D.Piva) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "001"
              TRD.Valore = Trim(D.Piva)
            ElseIf Not D.CFis = "" Then
              TRD.Quadro = sq + (D.Rigo) & "002"
              TRD.Valore = Trim(D.CFis)
            Else
              MsgBox("Cliente senza PIva e CFiscale -> " & D.QD_CliCod_key, MsgBoxStyle.Critical)
              FileClose(80)
              Exit Sub
            End If
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "003"
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "004"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "005"
            TRD.Valore = Trim(D.DNumDoc)
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "006"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "007"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.Imp > 999999 Then  '<<<< 02/01/2013 -> Imp senza Iva
              TRD.Quadro = sq + (D.Rigo) & "010"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            xTotaleImponibileNE = xTotaleImponibileNE + D.Imp '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaNE = xTotaleivaNE + D.Iva
          ElseIf D.QD = "NR" Then
            sq = "NR"
            xrighiInNR = xrighiInNR + 1
            ' ** Questa va solo all'inizio del cliente
            If Not Trim(D.Piva) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "001"
              TRD.Valore = Trim(D.Piva)
            Else
              MsgBox("Cliente senza PIva e CFiscale -> " & D.QD_CliCod_key, MsgBoxStyle.Critical)
              FileClose(80)
              Exit Sub
            End If
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "002"
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "003"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "004"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "005"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.Imp > 999999 Then   '<<<< 02/01/2013 -> Imp senza Iva
              TRD.Quadro = sq + (D.Rigo) & "006"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            xTotaleImponibileNr = xTotaleImponibileNr + D.Imp   '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaNR = xTotaleivaNR + D.Iva
          ElseIf D.QD = "FN" Then
            sq = "FN"
            xrighiInFN = xrighiInFN + 1
            Right$(D.QD_CliCod_key, 4)
            ' ** Questa va solo all'inizio del cliente
            'qui intanto lato cliente non GESTIONIAMO codici fiscali
            If Not Trim(D.CliDe1) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "007"
              TRD.Valore = D.CliDe1
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Citta) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "008"
              TRD.Valore = D.Citta
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Paese) = "" Then
              ' Paese only decides whether the field is written; the value written is
              ' CodicePaeseUIC, right-aligned in 16 characters.
              xCodPaeseUIC = D.CodicePaeseUIC
              TRD.Quadro = sq + (D.Rigo) & "009"
              TRD.Valore = Right((New String(" "c, 16)) & xCodPaeseUIC, 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Indirizzo) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "010"
              TRD.Valore = D.Indirizzo
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            TRD.Quadro = sq + (D.Rigo) & "011"
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "012"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "013"
            TRD.Valore = Trim(D.DNumDoc)
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            ' ** Nolo/Leasing **
            If Not Trim(D.NoleggioLeasing) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "014"
              TRD.Valore = Trim(D.NoleggioLeasing)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "015"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "016"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.Imp > 999999 Then   '<<<< 02/01/2013 -> Imp senza Iva
              TRD.Quadro = sq + (D.Rigo) & "017"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            xTotaleImponibileFN = xTotaleImponibileFN + D.Imp '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaFN = xTotaleivaFN + D.Iva
          ElseIf D.QD = "SE" Then
            sq = "SE"
            xrighiInSE = xrighiInSE + 1
            Right$(D.QD_CliCod_key, 4)
            ' ** Questa va solo all'inizio del cliente
            'qui intanto lato cliente non GESTIONIAMO codici fiscali
            If Not Trim(D.CliDe1) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "007"
              TRD.Valore = D.CliDe1
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Citta) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "008"
              TRD.Valore = D.Citta
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Paese) = "" Then
              xCodPaeseUIC = D.CodicePaeseUIC
              TRD.Quadro = sq + (D.Rigo) & "009"
              TRD.Valore = Right((New String(" "c, 16)) & xCodPaeseUIC, 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If Not Trim(D.Indirizzo) = "" Then
              TRD.Quadro = sq + (D.Rigo) & "010"
              TRD.Valore = D.Indirizzo
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            TRD.Quadro = sq + (D.Rigo) & "012"
            TRD.Valore = (New String(" "c, 8)) & D.DDatDoc
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "013"
            TRD.Valore = (New String(" "c, 8)) & D.DDatReg
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            TRD.Quadro = sq + (D.Rigo) & "014"
            TRD.Valore = Trim(D.DNumDoc)
            Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            ' ** Importo imponibile
            If Not D.Imp = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "015"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Imp), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            ' ** Importo Iva
            If Not D.Iva = 0 Then
              TRD.Quadro = sq + (D.Rigo) & "016"
              TRD.Valore = Right((New String(" "c, 16)) & Str$(D.Iva), 16)
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            If D.Imp > 999999 Then  '<<<< 02/01/2013 -> Imp senza Iva
              TRD.Quadro = sq + (D.Rigo) & "017"
              TRD.Valore = (New String(" "c, 15)) & "1"
              Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=False)
            End If
            xTotaleImponibileSE = xTotaleImponibileSE + D.Imp   '<<<< 02/01/2013 -> Imp senza Iva
            xTotaleivaSE = xTotaleivaSE + D.Iva
            ' **
          End If
        Else
          ' Shown once for each skipped row.
          MsgBox("Fattura Saltata")
        End If

      Next

      ' Qui Scrittura Ultimo Record;
      ' **** Chiude e scrive l'ultimo Quadro
      Write_Record(StmpQD, TRD, iNumRec, RTD, bForzaPUT:=True)

    End If

    ' Slots 1 and 2 hold A and B, and every slot since then is a D record, so 9 written slots mean
    ' 7 D records. The final forced put has already run, so the last buffer is included in the
    ' count.
    iNumTotaleRecordD = iNumRec - 2

    ' ******************************************************************

    StmpQD = ""
    ' The E record packs its fields directly into StmpQD without calling Write_Record. Each code
    ' here is already 8 characters ("TA" plus two 3-digit parts) and each value is 16.
    sq = "TA"
    'RTE
    ' ******************************************************************
    RTE.Tipo = "E"
    RTE.CodFisSoggObb = Trim(codiceFiscaleAzienda).PadRight(16)
    RTE.ProgModulo = "00000001"
    RTE.Filler01 = "".PadRight(3)
    RTE.Filler02 = "".PadRight(25)
    RTE.Filler03 = "".PadRight(20)
    RTE.CodFisProdSoftware = Trim(codFisProduttoreSoftware).PadRight(16)

    TRD.Quadro = sq + "004" & "001"
    ' The FE count is always written, even when it is zero; the other counts are written only when
    ' positive. For example, 7 FE rows give "TA004001" followed by 14 spaces and " 7".
    TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInFE), 16)
    StmpQD = StmpQD & TRD.Quadro & TRD.Valore

    If xrighiInFR > 0 Then
      TRD.Quadro = sq + "005" & "001"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInFR), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    ' FR summary rows are reported separately, under TA005002.
    If xrighiInTU > 0 Then
      TRD.Quadro = sq + "005" & "002"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInTU), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    If xrighiInNE > 0 Then
      TRD.Quadro = sq + "006" & "001"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInNE), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    If xrighiInNR > 0 Then
      TRD.Quadro = sq + "007" & "001"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInNR), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    If xrighiInFN > 0 Then
      TRD.Quadro = sq + "009" & "001"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInFN), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    If xrighiInSE > 0 Then
      TRD.Quadro = sq + "010" & "001"
      TRD.Valore = Right((New String(" "c, 16)) & Str$(xrighiInSE), 16)
      StmpQD = StmpQD & TRD.Quadro & TRD.Valore
    End If

    ' ** Buon viaggio
    RTE.QD = StmpQD
    RTE.Filler04 = "".PadRight(8)
    RTE.ChrControllo = "A"
    RTE.ChrFineRiga = Chr(13) & Chr(10) & Chr(10)
    ' **** Scrittura record di inizio fornitura
    iNumRec += 1
    ' The single E record goes into the slot after the last D record.
    FilePut(80, RTE, iNumRec)
    ' ****************************************************************

    ' ****************************************************************
    ' **** Record di fine oggetto
    ' ****************************************************************
    RTZ.Tipo = "Z"                                                        ' 01 Il 1° carattere deve essere uguale a "Z"
    RTZ.Filler01 = "".PadRight(14)                                        ' 02 -> 15 Filler - Riempire di spazi
    RTZ.NumRecord_B = "000000001"                                         ' 16 -> 24 Numero record B (Statico - 000000001 per forza) è presente sempre solo un record Tipo B
    RTZ.NumRecord_C = "000000000"                                         ' 25 -> 33 Numero record tipo C (Statico - 000000000 per forza) I record Tipo C non sono gestiti dal quadro di provincia
    ' The computed D count, zero-padded to nine digits, so 12 becomes "000000012".
    RTZ.NumRecord_D = CStr(iNumTotaleRecordD).PadLeft(9, "0"c)            ' 34 -> 42 Numero record D b
    RTZ.NumRecord_E = "000000001"                                         ' 43 -> 51 Numero record E (Statico - 000000001 per forza) è presente sempre solo un record Tipo E
    RTZ.Filler02 = "".PadRight(1846)                                      ' 51 -> 2888 Filler - Riempire di spazi
    RTZ.ChrControllo = "A"                                                ' 2889 Sempre " A " Alt A
    RTZ.ChrFineRiga = Chr(13) & Chr(10) & Chr(10)                         ' 2890+ Chiusura riga - Cr (Carriage Return) + Lf (Line Feed)
    ' **** Scrittura record di fine coda
    iNumRec += 1
    FilePut(80, RTZ, iNumRec)
    ' ***
    FileClose(80)
    ' ***
    MsgBox("Operazione Completata" & vbCrLf & vbCrLf & _
            "Imponibile FE " & vbTab & xTotaleImponibileFE & vbTab & "       Iva FE " & vbTab & xTotaleivaFE & vbCrLf & _
            "Imponibile FR " & vbTab & xTotaleImponibileFR & vbTab & "       Iva FR " & vbTab & xTotaleivaFR & vbCrLf & _
            "Imponibile NE " & vbTab & xTotaleImponibileNE & vbTab & "       Iva NE " & vbTab & xTotaleivaNE & vbCrLf & _
            "Imponibile NR " & vbTab & xTotaleImponibileNr & vbTab & "       Iva NR " & vbTab & xTotaleivaNR & vbCrLf & _
            "Imponibile FN " & vbTab & xTotaleImponibileFN & vbTab & "       Iva FN " & vbTab & xTotaleivaFN & vbCrLf & _
            "Imponibile SE " & vbTab & xTotaleImponibileSE & vbTab & "       Iva SE " & vbTab & xTotaleivaSE)
    ' Normal end of the method. The labelled blocks below run only when control jumps to them.
    Exit Sub

' Error block: it shows the error text and resumes at the statement after the failing one. For the
' one error number tested on the next line, it ends the method without a message.
OutUno:
    If Err.Number = 32755 Then Exit Sub
    MsgBox(Err.Description)
    Resume Next
' Closes file 80 so the channel is released before reporting the interruption.
Errore: ' Gestione errore bloccante
    FileClose(80)
    MsgBox("!!! Operazione Interrotta !!!")
  End Sub

  ''' <summary>
  ''' Appends one field to the D buffer, or writes the buffer as a D record at the next slot when
  ''' the buffer is full or bForzaPUT is True. Every parameter is ByRef: the padding below changes
  ''' the caller's TRD, and the buffer and slot counter are updated in the caller.
  ''' </summary>
  Private Shared Sub Write_Record(ByRef stmpQD As String, ByRef trd As CampiNonPosizionali, ByRef iNumRec As Integer, ByRef RTD As Record_Tipo_D, ByRef bForzaPUT As Boolean)
    ' *******************************************
    ' Descrizione: Memorizzazione Quadro
    ' Con salvataggio e Svuotamento var. kappa+resto=diviso - resto = Mod
    ' *******************************************
    ' ****************************************************************
    ' Sarà il programmatore de utilzzo della struttura ad assegnare
    ' all'interno del suo programma una variabile che farà riferimento
    ' alla struttura stessa
    ' ****************************************************************
    trd.Quadro = trd.Quadro.PadRight(8)
    ' Carriage returns inside a value become spaces, so the only CR in a record is its line
    ' ending.
    trd.Valore = trd.Valore.Replace(vbCr, " ")
    ' Values are padded and cut to exactly 16 characters, so a 20-character name keeps its first
    ' 16.
    trd.Valore = trd.Valore.PadRight(16).Substring(0, 16)
    ' ****************************************************************
    ' Un quadro può occupare max 1777 caratteri
    ' ****************************************************************
    If Len(Trim(stmpQD)) < 1776 And bForzaPUT = False Then
      stmpQD = stmpQD & trd.Quadro & trd.Valore
    Else
      ' ****************************************************************
      ' Memorizzo il record temporaneo del Quadro
      ' ****************************************************************
      RTD.QD = stmpQD
      RTD.Filler04 = "".PadRight(8)
      RTD.ChrControllo = "A"
      RTD.ChrFineRiga = Chr(13) & Chr(10)
      ' **** Scrittura record di inizio fornitura
      iNumRec += 1
      FilePut(80, RTD, iNumRec)
      ' On overflow, the current field becomes the first field of the new buffer. On a forced put,
      ' the current field is not stored, and the buffer is left for the caller to clear.
      If Not bForzaPUT Then
        ' ****************************************************************
        ' Svuoto la stringa del Quadro per continuare a scrvere sul
        ' nuovo record
        ' ****************************************************************
        stmpQD = ""
        stmpQD = stmpQD & trd.Quadro & trd.Valore
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns "1" when at least one row has the given section code, and "0" otherwise, including for
  ''' an empty list. FlagSN is not checked, so a section whose rows are all skipped is still
  ''' flagged.
  ''' </summary>
  Private Shared Function Torna_SE_Quadro_Compilato(ByVal sQuadro As String) As String
    If _Documenti.Any(Function(d) d.QD = sQuadro) Then Return "1"
    Return "0"
  End Function

End Class
