' Adds a "create file" button to an existing SAP Business One form and, when it is pressed, builds
' a text file from the rows of the one open form of type 1520000000. The constructor binds the
' form's controls, adds the button and reads the company's thousands and decimal separators, which
' are later used to parse amounts. The item event handler sends the button press to
' ManageCreaFile_Click, which checks the grid form, asks for a file name and calls
' CreaFileSpesometro. That method collects declaration parameters from this form's controls and
' from the company admin info, converts the eligible grid rows through
' MatrixToDocumentoSpesometro, and passes everything to ServiziSpesometroEx.CreaFileSpesometro.
' Handlers are removed when the form unloads.
Imports PRINOFEN.Common.AppFX.Utils

<Obsolete("Gestione spesometro non più attuale")>
Partial Public Class CatchComunicazioneOperazioniIvaParametri

    ''' <summary>
    ''' Item IDs of controls already on the hosted form. SetControls looks up each one, so an ID
    ''' missing from the form makes Items.Item throw during construction, and the constructor's
    ''' Catch handles it.
    ''' </summary>
    Private Const UID_cboTipoFornitore As String = "1520000037"
    Private Const UID_cboImpegno As String = "1520000068"
    Private Const UID_optOrdinario As String = "1520000057"
    Private Const UID_optSostitutivo As String = "1520000058"
    Private Const UID_optAnnullamento As String = "1520000059"
    Private Const UID_chkImpresaIndividuale As String = "1520000041"
    Private Const UID_txtNumCAF As String = "1520000067"
    Private Const UID_txtDataImpegno As String = "1520000069"
    Private Const UID_txtCodFisProdSw As String = "1320000105"
    Private Const UID_txtCodAteco As String = "1320000076"
    Private Const UID_txtCodFisIntermediario As String = "1520000066"
    Private Const UID_txtNumDichTelSosAnn As String = "1520000061"
    Private Const UID_txtNumDichAttrSosAnn As String = "540000072"

    Private Const UID_cmdInterrompere As String = "1520000035"

    ''' <summary>
    ''' The create button is added by this class, not found on the form, so its ID is a plain name
    ''' that the item event handler matches on press.
    ''' </summary>
    Private Const UID_cmdCreaFile As String = "cmdCreaFil"

    Dim cboTipoFornitore As SAPbouiCOM.ComboBox
    Dim cboImpegno As SAPbouiCOM.ComboBox
    Dim optOrdinario As SAPbouiCOM.OptionBtn
    Dim optSostitutivo As SAPbouiCOM.OptionBtn
    Dim optAnnullamento As SAPbouiCOM.OptionBtn
    Dim chkImpresaIndividuale As SAPbouiCOM.CheckBox
    Dim txtNumCAF As SAPbouiCOM.EditText
    Dim txtDataImpegno As SAPbouiCOM.EditText
    Dim txtCodFisProdSw As SAPbouiCOM.EditText
    Dim txtCodAteco As SAPbouiCOM.EditText
    Dim txtCodFisIntermediario As SAPbouiCOM.EditText
    Dim txtNumDichTelSosAnn As SAPbouiCOM.EditText
    Dim txtNumDichAttrSosAnn As SAPbouiCOM.EditText

    ''' <summary>
    ''' Item ID used in CreaFileSpesometro to fetch the matrix from the register form; it is
    ''' initialised to the same value as the company-name column ID.
    ''' </summary>
    Private UID_Mtx As String = UID_ColRagioneSociale

    ''' <summary>
    ''' Column IDs that MatrixToDocumentoSpesometro matches against ColumnsInfo to find each
    ''' column's position in the converted grid.
    ''' </summary>
    Private Const UID_ColCodiceBP As String = "1520000001"
    Private Const UID_ColRagioneSociale As String = "1520000003"

    Private Const UID_ColQuadro As String = "1320000045"
    Private Const UID_ColComprendi As String = "1520000031"
    Private Const UID_ColImportoBase As String = "1520000015"
    Private Const UID_ColImportoIva As String = "1520000017"
    Private Const UID_ColPartitaIVA As String = "1520000005"
    Private Const UID_ColObjType As String = "1520000025"
    Private Const UID_ColDocEntry As String = "1520000027"

    Private Const UID_ColNumeroDocumento As String = "1520000011"

    Dim Mtx As SAPbouiCOM.Matrix

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' Filled once by GetSeparatoreMigliaiaDecimali during construction and passed to GetImporto
    ''' for every grid amount that is parsed.
    ''' </summary>
    Dim SeparatoreMigliaia As String = ""
    Dim SeparatoreDecimali As String = ""

    ''' <summary>
    ''' Country list loaded by CaricaListaPaesi before the row loop and searched by GetCodicePaese
    ''' for UIC codes.
    ''' </summary>
    Dim Csp As IList(Of VELLANIA.Common.BO.Country)

    ''' <summary>
    ''' costruttore che carica la maschera
    ''' </summary>
    ''' <param name="formUID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal formUID As String)

        ' Any failure while binding controls or adding the button is logged and shown in a message
        ' box instead of reaching the caller.
        Try

            FormUniqueID = formUID

            Form = Common.AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)

            SetClass()

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            Common.AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString, , "Ok")
        End Try

    End Sub

    ''' <summary>
    ''' setta le variabili globali alle costanti
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetClass()

        ' Controls are bound before AddHandlers, so no event reaches the handlers before the
        ' control fields are assigned.
        SetControls()
        SetUDSAndBind()
        AddHandlers()

        GetSeparatoreMigliaiaDecimali()

    End Sub

    Private Sub GetSeparatoreMigliaiaDecimali()

        ' Separators come from the company admin settings, so amount cells formatted with those
        ' settings can be parsed back into numbers by GetImporto.
        Dim ai As SAPbobsCOM.AdminInfo
        ai = GetAdminInfo()
        SeparatoreMigliaia = ai.ThousandsSeparator
        SeparatoreDecimali = ai.DecimalSeparator

    End Sub

    ''' <summary>
    ''' setta le variabili per prelevare i combo del form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetControls()

        ' Specific returns the late-bound control object, which is assigned to the typed field so
        ' its Value, Selected or Checked can be read later.
        cboTipoFornitore = Form.Items.Item(UID_cboTipoFornitore).Specific
        cboImpegno = Form.Items.Item(UID_cboImpegno).Specific
        optOrdinario = Form.Items.Item(UID_optOrdinario).Specific
        optSostitutivo = Form.Items.Item(UID_optSostitutivo).Specific
        optAnnullamento = Form.Items.Item(UID_optAnnullamento).Specific
        chkImpresaIndividuale = Form.Items.Item(UID_chkImpresaIndividuale).Specific
        txtNumCAF = Form.Items.Item(UID_txtNumCAF).Specific
        txtDataImpegno = Form.Items.Item(UID_txtDataImpegno).Specific
        txtCodFisProdSw = Form.Items.Item(UID_txtCodFisProdSw).Specific
        txtCodAteco = Form.Items.Item(UID_txtCodAteco).Specific
        txtCodFisIntermediario = Form.Items.Item(UID_txtCodFisIntermediario).Specific
        txtNumDichTelSosAnn = Form.Items.Item(UID_txtNumDichTelSosAnn).Specific
        txtNumDichAttrSosAnn = Form.Items.Item(UID_txtNumDichAttrSosAnn).Specific

        ' The existing interrupt button is used only for its Top, so the new button sits on the
        ' same row, 150 wide and 15 from the right edge: on a form 600 wide, Left = 600 - 150 - 15
        ' = 435.
        Dim btnInterrompiItem As SAPbouiCOM.Item = Form.Items.Item(UID_cmdInterrompere)

        'Creaz. bottone creaFileSpesometro
        Dim btnItem As SAPbouiCOM.Item = Form.Items.Add(UID_cmdCreaFile, SAPbouiCOM.BoFormItemTypes.it_BUTTON)
        btnItem.Top = btnInterrompiItem.Top
        btnItem.Width = 150
        btnItem.Left = Form.Width - btnItem.Width - 15
        DirectCast(btnItem.Specific, SAPbouiCOM.Button).Caption = "Crea file spesometro con Ring"

    End Sub

    ''' <summary>
    ''' crea le colonne matriciali nella griglia, setta i campi utente e fa il bind ai campi utente di questi
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetUDSAndBind()

    End Sub

    ''' <summary>
    ''' gestione degli eventi generati sul form
    ''' </summary>
    ''' <param name="FormUID">UID del form</param>
    ''' <param name="pVal">Dati dell'evento</param>
    ''' <param name="BubbleEvent">Se l’evento creato sul client dovrà procedere oppure essere annullato.</param>
    ''' <remarks></remarks>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' Item events for every open form arrive here, so only those for the form this instance
        ' was built on are handled.
        If pVal.FormUID = FormUniqueID Then

            ' The file is built in the before-action phase of the press; BubbleEvent is left
            ' unchanged, so the standard processing of the press still follows.
            If pVal.BeforeAction Then

                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                        Select Case pVal.ItemUID
                            Case UID_cmdCreaFile
                                ManageCreaFile_Click()
                        End Select
                End Select

            Else
                'dopo l'esecuzione standard di SAP
                Select Case pVal.EventType
                    ' Detaches the handlers after the form closes so this instance stops receiving
                    ' events for a form that no longer exists.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveHandlers()
                End Select
            End If

        End If

    End Sub

    ''' <summary>
    ''' Empty handlers: form data, right-click and menu events reach this class but trigger nothing.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

    End Sub
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

    End Sub
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

    End Sub

    ''' <summary>
    ''' Counts open forms of type "1520000000". More than one shows a message and returns False.
    ''' With none, it returns False and frmGriglia stays Nothing.
    ''' </summary>
    Private Function ControllaFormGriglia(ByRef frmGriglia As SAPbouiCOM.Form) As Boolean
        ' cont starts at zero; frmGriglia is overwritten at each match, so with exactly one match
        ' it holds that form when the loop ends.
        Dim cont As Integer

        For Each frm As SAPbouiCOM.Form In Common.AddOn.sboApp.Forms

            If frm.TypeEx = "1520000000" Then
                cont = cont + 1

                If cont > 1 Then
                    Common.AddOn.sboApp.MessageBox("Sono state aperte troppe finestre relativamente ai registri IVA, chiuderle e riprovare.", , "Ok")
                    ControllaFormGriglia = False
                    Exit Function
                End If

                frmGriglia = frm
            End If

        Next

        ' True only when exactly one form matched; with none, the caller skips the export without
        ' a message.
        ControllaFormGriglia = (cont = 1)

    End Function

    Private Sub ManageCreaFile_Click()

        ' Starts as Nothing because it is passed ByRef and stays unset when no matching form is
        ' open.
        Dim frmGriglia As SAPbouiCOM.Form = Nothing

        If ControllaFormGriglia(frmGriglia) Then

            ' An empty file name ends the action without any message or status text.
            Dim nomeFile As String = SceltaFile()

            If Not nomeFile = "" Then

                Common.AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                ' The form stays frozen while the file is built, and Finally unfreezes it whether
                ' the build succeeds or throws.
                Form.Freeze(True)

                Try

                    CreaFileSpesometro(frmGriglia, nomeFile)

                    Common.AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                Catch ex As Exception
                    ' Errors from building the file are logged, then reported in both the status
                    ' bar and a message box with the full exception text.
                    Common.Servizi.ServiziLog.LogException(ex)
                    Common.AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Common.AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString, , "Ok")
                Finally
                    Form.Freeze(False)
                End Try

            End If

        End If

    End Sub

    Private Sub CreaFileSpesometro(ByVal frmGriglia As SAPbouiCOM.Form, ByVal nomeFile As String)

        Dim TipoFornitore As String
        Dim RagioneSocialeClient As String
        Dim PartitaIvaClient As String 'quello della società dove sta operando Ring...11 cifre senza IT davanti
        Dim CodiceFiscaleProduttoreSW As String

        Dim TipoDichiarazione As String = ""
        Dim CodiceFisicoSocieta As String
        Dim CodiceAteco As String

        Dim TelefonoAziendale As String
        Dim FaxAziendale As String
        Dim EmailAziendale As String

        Dim Individuale As Boolean

        Dim PartitaIVAIntermediario As String
        Dim NumeroCAFIntermediario As String

        Dim TipoImpegnoString As String = ""

        Dim DataImpegno As String
        Dim NumeroDichSost As String
        Dim NumeroDichAnn As String

        Dim ai As SAPbobsCOM.AdminInfo
        ai = GetAdminInfo()

        ' Reading Selected.Value assumes a value is chosen in the combo; otherwise the exception
        ' goes up to ManageCreaFile_Click, which logs and reports it.
        TipoFornitore = cboTipoFornitore.Selected.Value

        RagioneSocialeClient = ai.CompanyName
        ' The company VAT number sent to the file comes from FederalTaxID2.
        PartitaIvaClient = ai.FederalTaxID2

        CodiceFiscaleProduttoreSW = txtCodFisProdSw.Value

        ' The option buttons map to codes 0, 1 and 2; if none is selected the code stays empty,
        ' and if several read as selected the later check wins.
        If optOrdinario.Selected Then TipoDichiarazione = "0"
        If optSostitutivo.Selected Then TipoDichiarazione = "1"
        If optAnnullamento.Selected Then TipoDichiarazione = "2"

        ' Substring(2) drops the first two characters of the tax ID, so "IT01234567890" becomes
        ' "01234567890"; an ID shorter than two characters makes it throw.
        CodiceFisicoSocieta = ai.FederalTaxID.Substring(2) 'qui c'è lo stesso della parta IVA e considera 0000

        CodiceAteco = txtCodAteco.Value
        TelefonoAziendale = ai.PhoneNumber1
        FaxAziendale = ai.FaxNumber
        EmailAziendale = ai.eMail

        Individuale = chkImpresaIndividuale.Checked

        PartitaIVAIntermediario = txtCodFisIntermediario.Value
        NumeroCAFIntermediario = txtNumCAF.Value

        Dim DataString As String

        ' Only the values "1" and "2" are passed on; any other selection leaves the commitment
        ' type as an empty string.
        Select Case cboImpegno.Selected.Value
            Case "1"
                TipoImpegnoString = "1"
            Case "2"
                TipoImpegnoString = "2"
        End Select

        ' Emptiness is checked on the displayed String, but the date is parsed from Value, read as
        ' year (4 digits), month (2) and day (2), then rewritten as day, month, year with no
        ' separators.
        If txtDataImpegno.String = "" Then
            DataString = ""
        Else
            Dim D As New Date(CInt(txtDataImpegno.Value.Substring(0, 4)), CInt(txtDataImpegno.Value.Substring(4, 2)), CInt(txtDataImpegno.Value.Substring(6, 2)))
            DataString = D.ToString("ddMMyyyy")

        End If

        DataImpegno = DataString

        NumeroDichSost = txtNumDichTelSosAnn.Value

        NumeroDichAnn = txtNumDichAttrSosAnn.Value

        'bound mtx
        Mtx = frmGriglia.Items.Item(UID_Mtx).Specific

        ' The live SAP matrix is converted once into an in-memory structure, and all row reading
        ' is done on that copy.
        Dim mat As Common.XmlStructure.Matrix = Common.Servizi.ServiziMatrix.GetNetMatrix(Mtx)
        Dim documenti As IList(Of ServiziSpesometroEx.DocumentoSpesometro) = MatrixToDocumentoSpesometro(mat)

        ' The declaration year is taken from the first converted document's registration date; if
        ' no row qualifies, First throws and the error is reported by ManageCreaFile_Click.
        Dim Annualita As Integer = documenti.First.DataRegistrazione.Year

        ' All values are passed by position, so their order must match the parameter list of
        ' ServiziSpesometroEx.CreaFileSpesometro.
        ServiziSpesometroEx.CreaFileSpesometro(nomeFile, documenti, TipoFornitore, RagioneSocialeClient, PartitaIvaClient, CodiceFiscaleProduttoreSW,
                                        TipoDichiarazione, CodiceFisicoSocieta, CodiceAteco, TelefonoAziendale, FaxAziendale, EmailAziendale, Individuale,
                                        Annualita, PartitaIVAIntermediario, NumeroCAFIntermediario, TipoImpegnoString, DataImpegno, NumeroDichSost, NumeroDichAnn)

    End Sub

    Private Function SceltaFile() As String

        SceltaFile = ""

        ' Save dialog that adds the .txt extension, asks before overwriting and opens in the
        ' company's XML file folder; the result is whatever FileName holds after ShowDialog.
        Using FileDialog As New Common.GetFileName(Common.SBOPlugins.Enumerations.eFileDialog.SaveFile)
            FileDialog.AddExtension = True
            FileDialog.DefaultExt = "txt"
            FileDialog.Filter = "Text files (*.txt)|*.txt"
            FileDialog.OverwritePrompt = True
            FileDialog.Title = "Indicare percorso e nome del file"
            FileDialog.InitialDirectory = GetXmlFileFolderPath()
            FileDialog.ShowDialog()
            SceltaFile = FileDialog.FileName
        End Using

    End Function

    ''' <summary>
    ''' Turns the grid rows into export records. The grid is read as grouped: the quadro, business
    ''' partner code, name and VAT number cells are taken only when not empty, and the last seen
    ''' values carry forward to the following rows. Each included row loads its SAP document or
    ''' journal entry to fill addresses, dates and the reverse-charge flag.
    ''' </summary>
    Private Function MatrixToDocumentoSpesometro(ByVal mt As Common.XmlStructure.Matrix) As IList(Of ServiziSpesometroEx.DocumentoSpesometro)

        MatrixToDocumentoSpesometro = New List(Of ServiziSpesometroEx.DocumentoSpesometro)

        'contatore delle righe elaborate
        Dim n As Integer

        'quadro
        Dim indice_colonna_quadro As Integer

        'codice bp e nome per verificare se siano gli stessi per "raggruppare"
        Dim indice_colonna_codices As Integer
        Dim indice_colonna_nomes As Integer
        Dim indice_colonna_imp_base As Integer
        Dim indice_colonna_imp_iva As Integer
        Dim indice_colonna_piva As Integer
        Dim indice_colonna_obtype As Integer
        Dim indice_colonna_comprendi As Integer
        Dim indice_colonna_ndoc As Integer

        Dim indice_colonna_docentry As Integer

        'doc
        Dim d As ServiziSpesometroEx.DocumentoSpesometro
        Dim doc As SAPbobsCOM.Documents = Nothing

        'codice quadro
        Dim Qd As String = ""
        'Nome e codice bp
        Dim KeyPrecedenteCliente As String = ""
        Dim CodBpPrecedente As String = ""
        Dim NomePrecedente As String = ""

        'contiene il codice iva che prima dava vita al reverse charge
        Dim CodiceIvaReverseCharge As IList(Of String)

        'preleva gli indici delle colonne
        For nColumns = 0 To mt.ColumnsInfo.Length - 1

            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColCodiceBP Then
                indice_colonna_codices = nColumns
            End If

            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColRagioneSociale Then
                indice_colonna_nomes = nColumns
            End If
            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColImportoBase Then
                indice_colonna_imp_base = nColumns
            End If
            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColImportoIva Then
                indice_colonna_imp_iva = nColumns
            End If
            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColPartitaIVA Then
                indice_colonna_piva = nColumns
            End If
            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColQuadro Then
                indice_colonna_quadro = nColumns
            End If
            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColComprendi Then
                indice_colonna_comprendi = nColumns
            End If

            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColNumeroDocumento Then
                indice_colonna_ndoc = nColumns
            End If

            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColObjType Then
                indice_colonna_obtype = nColumns
            End If

            If mt.ColumnsInfo(nColumns).UniqueID = UID_ColDocEntry Then
                indice_colonna_docentry = nColumns
            End If

        Next

        ' Reverse-charge VAT codes and the country list are loaded once before the row loop rather
        ' than per row.
        CodiceIvaReverseCharge = GetCodiciIvaReverseCharge()

        CaricaListaPaesi()

        'preleva i valori nelle celle
        For Each Riga As Common.XmlStructure.MatrixRow In mt.Rows

            ' Carry-forward: an empty cell keeps the value from the last row that had one, so rows
            ' under a group header inherit its quadro and partner.
            If Not Riga.Columns(indice_colonna_quadro).Value = "" Then
                Qd = Riga.Columns(indice_colonna_quadro).Value
            End If

            If Not Riga.Columns(indice_colonna_codices).Value = "" Then
                CodBpPrecedente = Riga.Columns(indice_colonna_codices).Value
                NomePrecedente = Riga.Columns(indice_colonna_nomes).Value
            End If

            ' A 13-character VAT number loses its first two characters ("IT01234567890" gives
            ' "01234567890"); any other length is kept as is, and the result fills both Piva and
            ' CFis.
            If Not Riga.Columns(indice_colonna_piva).Value = "" Then
                If Riga.Columns(indice_colonna_piva).Value.Length = 13 Then
                    KeyPrecedenteCliente = Riga.Columns(indice_colonna_piva).Value.Substring(2)  'sopprime il p.Iva...

                Else
                    KeyPrecedenteCliente = Riga.Columns(indice_colonna_piva).Value
                End If
            End If

            'settare doc 
            If Not Riga.Columns(indice_colonna_obtype).Value = "" AndAlso Riga.Columns(indice_colonna_comprendi).Value = "Y" Then
                ' A record is built only for rows that have an object type and are marked "Y" in
                ' the include column.
                d = New ServiziSpesometroEx.DocumentoSpesometro

                ' Types 13 and 18 are marked "F" and types 14 and 19 "N", each loading the
                ' matching SAP document by DocEntry; every other type, journal entries included,
                ' leaves doc as Nothing.
                Select Case Riga.Columns(indice_colonna_obtype).Value

                    Case "13" ' Fattura di vendita
                        d.DTipDoc = "F"
                        doc = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oInvoices)
                        doc.GetByKey(Riga.Columns(indice_colonna_docentry).Value)

                    Case "14" ' Nota di credito su vendita
                        d.DTipDoc = "N"
                        doc = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCreditNotes)
                        doc.GetByKey(Riga.Columns(indice_colonna_docentry).Value)

                    Case "18" ' Fattura di acquisto
                        d.DTipDoc = "F"
                        doc = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
                        doc.GetByKey(Riga.Columns(indice_colonna_docentry).Value)

                    Case "19" ' Nota di credito su acquisto 
                        d.DTipDoc = "N"
                        doc = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)
                        doc.GetByKey(Riga.Columns(indice_colonna_docentry).Value)

                    Case Else
                        doc = Nothing

                End Select

                'calcoli per che prendiamo i corrispettivi lordi!!!!
                Dim Imponibile As Double
                Dim IVA As Double

                ' For quadro "SE" the amounts come from the document's system-currency totals,
                ' truncated toward zero: DocTotalSys 1220.75 and VatSumSys 220.40 give Imponibile
                ' 1000 and IVA 220. Every other row, journal entries included, parses the grid's
                ' base and VAT cells.
                If Qd = "SE" AndAlso doc IsNot Nothing Then

                    Imponibile = Math.Truncate(CDec(doc.DocTotalSys) - CDec(doc.VatSumSys))
                    IVA = Math.Truncate(doc.VatSumSys)

                Else

                    ' Amount cells are parsed with the company separators; the Decimal result is
                    ' stored in a Double.
                    Imponibile = GetImporto(Riga.Columns(indice_colonna_imp_base).Value, SeparatoreDecimali, SeparatoreMigliaia)
                    IVA = GetImporto(Riga.Columns(indice_colonna_imp_iva).Value, SeparatoreDecimali, SeparatoreMigliaia)

                End If

                ' Rows whose base and VAT are both zero are released and skipped; Continue For
                ' also skips the row counter, so they do not count toward progress.
                If (Imponibile = 0 And IVA = 0) Then
                    ComUtils.Release(doc)
                    Continue For
                End If

                'per ogni documento forzato
                d.QD = Qd
                d.Modulo = ""
                d.Rigo = ""

                d.SortFile_Modulo_Quadro_Rigo = ""
                d.QD_CliCod_key = ""

                ' The same carried-forward VAT value is used as both VAT number and tax code,
                ' together with the carried-forward partner name.
                d.Piva = KeyPrecedenteCliente
                d.CFis = KeyPrecedenteCliente
                d.CliDe1 = NomePrecedente
                d.DNumDoc = Riga.Columns(indice_colonna_ndoc).Value

                ' Journal entries have no address or country, take their dates from TaxDate and
                ' ReferenceDate, and are never marked reverse charge.
                If Riga.Columns(indice_colonna_obtype).Value = "30" Then 'JOURNAL ENTRIES - SOLO IL C/P

                    Dim je As SAPbobsCOM.JournalEntries
                    je = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
                    je.GetByKey(Riga.Columns(indice_colonna_docentry).Value)

                    d.Indirizzo = ""
                    d.Citta = ""
                    d.Paese = ""

                    d.DDatDoc = je.TaxDate.ToString("ddMMyyyy")
                    d.DDatReg = je.ReferenceDate.ToString("ddMMyyyy")

                    d.DataRegistrazione = je.ReferenceDate
                    ' The key is quadro, then partner code, then tax date as yyyyMMdd, so sorting
                    ' the text orders by quadro, partner and then date.
                    d.Sort_QD_CliCod_key_DDatDoc = Qd & CodBpPrecedente & je.TaxDate.ToString("yyyyMMdd")
                    d.ReverseCharge = "0"

                    ComUtils.Release(je)

                Else

                    ' PadRight(16) makes the string at least 16 characters long so Substring(0,
                    ' 16) cannot throw, and TrimEnd removes the padding; a 20-character address
                    ' keeps its first 16, a 5-character one stays at 5. The degree sign is
                    ' replaced with a space first.
                    d.Indirizzo = doc.Address.Replace("°", " ").PadRight(16).Substring(0, 16).TrimEnd()

                    d.Citta = doc.TaxExtension.CityB.PadRight(16).Substring(0, 16).TrimEnd()
                    d.Paese = doc.TaxExtension.CountryB.PadRight(16).Substring(0, 16).TrimEnd()

                    ' A UIC code is looked up only for countries other than Italy; a code not in
                    ' the list yields an empty string.
                    If Not d.Paese = Servizi.Context.NazioneItalia Then
                        d.CodicePaeseUIC = GetCodicePaese(d.Paese)
                    End If

                    d.DDatDoc = doc.TaxDate.ToString("ddMMyyyy")
                    d.DDatReg = doc.DocDate.ToString("ddMMyyyy")

                    d.DataRegistrazione = doc.DocDate
                    d.Sort_QD_CliCod_key_DDatDoc = Qd & CodBpPrecedente & doc.TaxDate.ToString("yyyyMMdd")

                    d.ReverseCharge = "0"

                    ' The document is marked reverse charge as soon as one line's VAT group is in
                    ' the reverse-charge list; the remaining lines are not checked.
                    For nLinea = 0 To doc.Lines.Count - 1
                        doc.Lines.SetCurrentLine(nLinea)
                        If CodiceIvaReverseCharge.Contains(doc.Lines.VatGroup) Then
                            d.ReverseCharge = "1"
                            Exit For 'doc loop
                        End If
                    Next

                End If

                ' The remaining fields are set to the same fixed values for every record.
                d.DNumReg = "" 'numero di repertorio
                d.DRigReg = "" 'riga di repertorio
                d.DCauReg = "" 'causale di registrazione

                d.Sort_QD_NumDoc = ""
                d.Imp = Imponibile
                d.Iva = IVA

                d.TipOpe = ""
                d.NoleggioLeasing = ""
                d.FlagSN = "S"
                d.dRigaSpread = 0
                d.QD_sRigaSpread = ""
                d.WriteFile = "N"
                d.Riepilogo = "0"
                d.Autofattura = "0"
                d.IvaNonEsposta = "0"

                MatrixToDocumentoSpesometro.Add(d)

                ' The COM business object is released once its data has been copied into the
                ' record.
                ComUtils.Release(doc)

            End If
            ' Counts processed rows so a progress message appears every 100 rows, measured against
            ' the total row count of the grid.
            n = n + 1

            If n Mod 100 = 0 Then
                Common.AddOn.StatusBarMsg("Documento " & n & " di " & mt.Rows.Count, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If

        Next

    End Function

    Private Function GetImporto(ByVal valore As String, ByVal sepDecimali As String, ByVal sepMigliaia As String) As Decimal

        ' The text is uppercased before the local currency symbol is removed, so the removal
        ' matches only if DivisaLocale is itself uppercase.
        Dim Vl As String = valore.ToUpper.Replace(Common.Context.B1Params.DivisaLocale, "")

        Dim ni As New Globalization.NumberFormatInfo
        ni.NumberDecimalSeparator = sepDecimali
        ni.NumberGroupSeparator = sepMigliaia

        'Mi Ritorna: 1.532,25 €uro
        Return Decimal.Parse(Vl, ni)

    End Function

    Private Function GetXmlFileFolderPath() As String

        ' Each call fetches the admin info again through the company service; nothing is cached.
        Return GetAdminInfo.XMLFileFolderPath

    End Function

    ''' <summary>
    ''' Restituisce la AdminInfo, strumentale per prelevare le intestazioni delle aziende
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Stesso codice della maschera di configurazione di soggettivo, serve per prendere la ragione sociale</remarks>
    Private Function GetAdminInfo() As SAPbobsCOM.AdminInfo

        Dim oCmpSrv As SAPbobsCOM.CompanyService
        oCmpSrv = mdlMain.Company.GetCompanyService
        Return oCmpSrv.GetAdminInfo

    End Function

    Private Function GetCodiciIvaReverseCharge() As IList(Of String)

        GetCodiciIvaReverseCharge = New List(Of String)
        ' Codes of the VAT groups returned for type "R"; each record's Code is read before
        ' MoveNext, so each record is added exactly once over RecordCount iterations.
        Dim codici As SAPbobsCOM.VatGroups = DAL.IvaDM.GetPerTipoListaAnnuale("R")

        For n = 0 To codici.Browser.RecordCount - 1

            GetCodiciIvaReverseCharge.Add(codici.Code)

            codici.Browser.MoveNext()
        Next

    End Function

    Private Sub CaricaListaPaesi()

        Csp = Common.Servizi.ServiziCountry.GetAll()

    End Sub

    Private Function GetCodicePaese(paese As String) As String

        ' Linear search for the first country whose Code equals the given value; when there is no
        ' match the caller gets an empty string.
        Dim countryIta As Common.BO.Country = (From c In Csp
                    Where c.Code = paese).FirstOrDefault()

        If countryIta Is Nothing Then
            Return ""
        Else
            Return countryIta.UICCode
        End If

    End Function

End Class
