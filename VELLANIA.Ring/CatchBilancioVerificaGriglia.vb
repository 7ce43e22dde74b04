' Adds custom CSV exports to an SAP Business One form that shows a matrix (item "24") of accounts
' and business partners. The constructor finds the form and runs SetClass while the form is
' frozen, which stores the matrix in Mtx. The menu handler catches menu 7169 before the
' application runs it and asks the user to choose an export type. Standard lets the application's
' own handling go on. Custom 1 is handed to CatchReportFinanziariGriglia.EsportaCsv, and custom 2
' builds a semicolon-separated file from the on-screen rows and opens it.
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common
Imports VELLANIA.Common.XmlStructure
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL

Partial Public Class CatchBilancioVerificaGriglia

#Region "Variabili locali"

    ''' <summary>
    ''' Column positions are read both from ColumnsInfo (header titles) and from each row's Columns
    ''' (values), so the export and IsRigaBP depend on the grid keeping this column order.
    ''' </summary>
    Private Const UID_Mtx As String = "24"
    Private Const UID_ColTipoRiga As Integer = 0
    Private Const UID_ColCodiceConto As Integer = 3
    Private Const UID_ColDareDIDS As Integer = 8
    Private Const UID_ColAvereDIDS As Integer = 9
    Private Const UID_ColSaldoDIDS As Integer = 10
    Private Const UID_ColSaldoDEDS As Integer = 16
    Private Const UID_ColObjType As Integer = 19
    ''' <summary>
    ''' Item UID of the option button on the criteria form that IsReportAnnuale reads.
    ''' </summary>
    Private Const UID_optCriteriSelezioneReportAnnuale As String = "78"

    Private Form As SAPbouiCOM.Form
    Private Mtx As SAPbouiCOM.Matrix

#End Region

#Region "Funzioni private"

    Private FormUniqueID As String

    ''' <summary>
    ''' Only rows whose type column equals this value are exported, and only they are used to find
    ''' the currency symbol.
    ''' </summary>
    Private Const TipoRigaContoBP As String = "Y"

#End Region

#Region "Costruttori"

    ''' <summary>
    ''' If SetClass throws, the exception is logged and shown in a message box, so construction
    ''' still completes and the object exists.
    ''' </summary>
    Public Sub New(formUID As String)
        Try
            FormUniqueID = formUID
            Form = AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            SetClass()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

#End Region

#Region "Funzioni Public"

    ''' <summary>
    ''' Shared, so it can be called on the criteria form itself. For any form type other than "166"
    ''' it returns False without reading any item.
    ''' </summary>
    Friend Shared Function IsReportAnnuale(formCriteriSelezione As SAPbouiCOM.Form) As Boolean
        If formCriteriSelezione.TypeEx = "166" Then
            Return CType(formCriteriSelezione.Items.Item(UID_optCriteriSelezioneReportAnnuale).Specific, SAPbouiCOM.OptionBtn).Selected
        Else
            Return False
        End If
    End Function

#End Region

#Region "Funzioni Private"

    ''' <summary>
    ''' Positions 20 and 21 hold the BP code and the account or BP name used by the custom 2 export.
    ''' </summary>
    Private ReadOnly Property UID_ColCodiceContoCodiceBP As Integer
        Get
            Return 20
        End Get
    End Property

    Private ReadOnly Property UID_ColNomeContoNomeBP As Integer
        Get
            Return 21
        End Get
    End Property

#Region "Impostazione classe"

    ''' <summary>
    ''' SetControls runs first, so Mtx is set before the later steps.
    ''' </summary>
    Private Sub SetClass()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()
    End Sub

    Private Sub SetControls()
        Mtx = Form.Items.Item(UID_Mtx).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

#End Region

#Region "Event Handlers e filtri"

    Private Sub SetEventFilters()
    End Sub

    Private Sub RemoveFilters()
    End Sub

    ''' <summary>
    ''' Only after-action events for this form are handled. On unload, filters and handlers are
    ''' removed so this instance stops reacting to events.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID <> FormUniqueID OrElse pVal.BeforeAction Then Exit Sub
        Select Case pVal.EventType
            Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                RemoveFilters()
                RemoveHandlers()
        End Select
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Runs only in the before-action phase and only while this form is the selected one,
            ' so other forms' use of the same menu is untouched.
            If Not Form.Selected OrElse Not pVal.BeforeAction Then Exit Sub
            Select Case pVal.MenuUID
                Case "7169"
                    Dim buttonRet = AddOn.sboApp.MessageBox($"Selezionare il tipo di esportazione: {vbNewLine}- Standard (con totali parziali){vbNewLine}- Personalizzata", 1, "Standard", "Personalizzata", "Annulla")
                    ' Only Standard (1) leaves BubbleEvent True. Custom (2) and Annulla (3) both
                    ' cancel the application's own handling of the menu.
                    If buttonRet <> 1 Then BubbleEvent = False
                    If buttonRet = 2 Then
                        buttonRet = AddOn.sboApp.MessageBox($"Selezionare il tipo di esportazione personalizzata: {vbNewLine}- Personalizzata 1 (senza totali parziali, esclude i BP){vbNewLine}- Personalizzata 2 (senza totali parziali, include i BP con relativa nazione)", 1, "Pers. 1", "Pers. 2", "Annulla")
                        Select Case buttonRet
                            ' Annulla (3) in the second dialog leaves BubbleEvent False, so
                            ' nothing is exported at all.
                            Case 1, 2
                                EsportaCsvPersonalizzata(buttonRet)
                        End Select
                    End If
            End Select
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            AddOn.sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' An exception thrown by either export skips the "completed" message and reaches the catch in
    ''' the menu handler.
    ''' </summary>
    Private Sub EsportaCsvPersonalizzata(buttonIndex As Integer)
        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Select Case buttonIndex
            Case 1 'Personalizzata 1
                EsportaCsvPersonalizzata1()
            Case 2 'Personalizzata 2
                EsportaCsvPersonalizzata2()
        End Select
        AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
    End Sub

    Private Sub EsportaCsvPersonalizzata1()
        CatchReportFinanziariGriglia.EsportaCsv(Mtx, UID_ColSaldoDIDS, Nothing, Form.Title, True)
    End Sub

    ''' <summary>
    ''' Writes one header line, then one line per row of type Y. Account rows get a letter prefix on
    ''' the account code, and BP rows get the BP code and the BP's country name.
    ''' </summary>
    Private Sub EsportaCsvPersonalizzata2()
        'Legge i dati direttamente dalla matrice a video per poter sfruttare eventuali filtri
        Dim matrix As Matrix = ServiziMatrix.GetNetMatrix(Mtx)
        Dim tipoRiga As String
        Dim formattedLine As String
        Dim sb As New Text.StringBuilder
        Dim simboloValuta = GetSimboloValutaInternaOSistema(matrix) 'Se non ci sono righe e quindi la matrice è vuota, il simbolo della valuta è stringa vuota
        With matrix.ColumnsInfo
            ' The header has eight fields, in the same order as each data line. The first three
            ' amount titles get the currency symbol in parentheses, and the last column's title
            ' does not.
            formattedLine = String.Format("Tipo;Conto Co.Ge./Codice BP;Nome;Nazione BP;{0} ({1});{2} ({3});", .ElementAt(UID_ColDareDIDS).Title, simboloValuta, .ElementAt(UID_ColAvereDIDS).Title, simboloValuta)
            formattedLine &= String.Format("{0} ({1});{2}", .ElementAt(UID_ColSaldoDIDS).Title, simboloValuta, .ElementAt(UID_ColSaldoDEDS).Title)
        End With
        sb.AppendLine(formattedLine)
        Dim codiceConto As String
        Dim codiceBP As String
        Dim nomeConto As String
        Dim nazioneBP As String
        Dim imptDare As String
        Dim imptAvere As String
        Dim imptSaldoDI As String
        Dim saldoSI As String
        'Per velocizzare la ricerca del nome della nazione, tengo una lista in cui memorizzo temporaneamente le mie interrogazioni
        Dim companyBP As BusinessPartners = AddOn.GetCompany.GetBusinessObject(BoObjectTypes.oBusinessPartners)
        Dim dicNazioni As New Generic.Dictionary(Of String, String)
        Dim nazServ As CountriesService = AddOn.GetCompany.GetCompanyService.GetBusinessService(ServiceTypes.CountriesService)
        Dim nazParams As CountryParams = nazServ.GetDataInterface(CountriesServiceDataInterfaces.csCountryParams)
        'Loop
        For Each riga In matrix.Rows
            tipoRiga = riga.Columns(UID_ColTipoRiga).Value
            If tipoRiga <> TipoRigaContoBP Then Continue For
            codiceConto = riga.Columns(UID_ColCodiceConto).Value
            If IsRigaBP(riga) Then
                codiceBP = riga.Columns(UID_ColCodiceContoCodiceBP).Value
                nazioneBP = ""
                ' If the BP is not found or has no country, the Nation field stays empty.
                If companyBP.GetByKey(codiceBP) AndAlso Not String.IsNullOrEmpty(companyBP.Country) Then
                    'Prova a vedere se già nella lista
                    If Not dicNazioni.TryGetValue(companyBP.Country, nazioneBP) Then
                        nazParams.Code = companyBP.Country
                        nazioneBP = nazServ.GetCountry(nazParams).Name
                        dicNazioni.Add(companyBP.Country, nazioneBP)
                    End If
                End If
            Else
                ' The account's group mask picks the prefix: 1 gives A, 2 or 3 gives P, 4 gives R,
                ' 5 to 8 gives C, and anything else gives "?". For example, account 1010 with mask
                ' 1 is written as A1010.
                Select Case ChartOfAccountsDM.GetGroupMask(codiceConto)
                    Case 1
                        codiceBP = "A" & codiceConto
                    Case 2, 3
                        codiceBP = "P" & codiceConto
                    Case 4
                        codiceBP = "R" & codiceConto
                    Case 5, 6, 7, 8
                        codiceBP = "C" & codiceConto
                    Case Else
                        codiceBP = "?" & codiceConto
                End Select
                nazioneBP = ""
            End If
            nomeConto = riga.Columns(UID_ColNomeContoNomeBP).Value
            ' The three amount columns are stripped of their currency symbol by GetImporto. The
            ' last column is copied as displayed.
            imptDare = GetImporto(riga.Columns(UID_ColDareDIDS).Value)
            imptAvere = GetImporto(riga.Columns(UID_ColAvereDIDS).Value)
            imptSaldoDI = GetImporto(riga.Columns(UID_ColSaldoDIDS).Value)
            saldoSI = riga.Columns(UID_ColSaldoDEDS).Value
            formattedLine = String.Format("{0};{1};{2};{3};{4};{5};{6};{7}", tipoRiga, codiceBP, nomeConto, nazioneBP, imptDare, imptAvere, imptSaldoDI, saldoSI)
            sb.AppendLine(formattedLine)
        Next
        ' A random file name in the temp folder means repeated exports from the same form never
        ' overwrite each other. Process.Start opens the file with whatever program the system
        ' associates with .csv.
        Dim fullFilePath As String = IO.Path.Combine(IO.Path.GetTempPath, $"{Form.Title}_{IO.Path.GetRandomFileName}.csv")
        IO.File.WriteAllText(fullFilePath, sb.ToString)
        Process.Start(fullFilePath)
    End Sub

    ''' <summary>
    ''' Compares the row's object-type column with the business partner object code. A non-numeric
    ''' value in that column makes CInt throw.
    ''' </summary>
    Friend Shared Function IsRigaBP(r As MatrixRow) As Boolean
        Return CInt(r.Columns(UID_ColObjType).Value) = BoObjectTypes.oBusinessPartners
    End Function

    ''' <summary>
    ''' Returns the first run of digits, commas, dots and minus signs. For example, "EUR -1.234,56"
    ''' gives "-1.234,56", and input with no such characters gives an empty string.
    ''' </summary>
    Private Function GetImporto(input As String) As String
        'Rimuove il simbolo della valuta
        Return Text.RegularExpressions.Regex.Match(input, "[0-9\,.-]+").Value.Trim
    End Function

    ''' <summary>
    ''' Takes the saldo DI text of the first type-Y row where it is not blank and removes the
    ''' numeric part. For example, "EUR 1.234,56" leaves "EUR". It returns empty when there are no
    ''' rows or no such row.
    ''' </summary>
    Private Function GetSimboloValutaInternaOSistema(matrix As Matrix) As String
        If matrix.Rows.Any Then
            Dim firstValue As String = matrix.Rows.FirstOrDefault(Function(r) r.Columns(UID_ColTipoRiga).Value = TipoRigaContoBP AndAlso Not String.IsNullOrWhiteSpace(r.Columns(UID_ColSaldoDIDS).Value))?.Columns(UID_ColSaldoDIDS).Value
            If String.IsNullOrWhiteSpace(firstValue) Then Return ""
            Dim imp As String = GetImporto(firstValue)
            Return firstValue.Replace(imp, "").Trim()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Creates a new service and makes a fresh query on every call. Nothing is cached, unlike the
    ''' dictionary used in the export loop.
    ''' </summary>
    Private Function GetNomeNazione(codiceNazione As String) As String
        Dim countryService As CountriesService = AddOn.GetCompany.GetCompanyService.GetBusinessService(ServiceTypes.CountriesService)
        Dim params As CountryParams = countryService.GetDataInterface(CountriesServiceDataInterfaces.csCountryParams)
        params.Code = codiceNazione
        Return countryService.GetCountry(params).Name
    End Function

#End Region

#End Region

End Class
