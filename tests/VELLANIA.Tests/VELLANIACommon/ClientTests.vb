Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports Xunit

''' <summary>001's UI side on the client stand-in: the connection, forms made by the add-on and the user's actions on them.</summary>
<Collection("Azienda")>
Public Class ClientTests

    Private Const FORM_XML As String =
        "<Application><forms><action type=""add""><form FormType=""BRABENEX_PROVA"" title=""Prova"" width=""300"" height=""200"">" &
        "<datasources><userdatasources><action type=""add""><datasource uid=""UDS_1"" type=""9"" size=""20""/></action></userdatasources></datasources>" &
        "<items><action type=""add"">" &
        "<item uid=""txtCodice"" type=""16""><specific><databind databound=""1"" table="""" alias=""UDS_1""/></specific></item>" &
        "<item uid=""lblCodice"" type=""8""><specific caption=""Codice""/></item>" &
        "<item uid=""btnEsegui"" type=""4""><specific caption=""Esegui""/></item>" &
        "<item uid=""2"" type=""4""><specific caption=""Annulla""/></item>" &
        "</action></items></form></action></forms></Application>"

    ''' <summary>A screen of the add-on: a form made by B1BaseUserForm, recording the presses its events bring.</summary>
    Private Class ModuloProva
        Inherits B1BaseUserForm

        Public ReadOnly Premuti As New List(Of String)

        Sub New()
            CreateForm("BRABENEX_PROVA", FORM_XML, SAPbouiCOM.BoFormModality.fm_None)
            Show()
        End Sub

        Public ReadOnly Property Uid As String
            Get
                Return FormUniqueID
            End Get
        End Property

        Public Function Valore(item As String) As String
            Return GetUdsValue(item)
        End Function

        Public Sub Imposta(item As String, valore As String)
            SetUdsValue(item, valore)
        End Sub

        Private Sub Dopo(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles MyBase.AfterItemAction
            If pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then Premuti.Add(pVal.ItemUID & "=" & GetUdsValue("txtCodice"))
        End Sub
    End Class

    ''' <summary>The start: the client's connection string, then the data API on the company the client is logged in to.</summary>
    <Fact>
    Public Sub Connect_ApplicazioneECompanyDelClient()
        Azienda.Client()
        SAPbobsCOM.StandIn.CompanyDB = "CLIENT_CONNECT"
        SAPbobsCOM.StandIn.DropCompany("CLIENT_CONNECT")

        AddOn.Connect("Connessione...", "", "0030002C0030002C0053")

        Assert.True(AddOn.Connected)
        Assert.NotNull(AddOn.sboApp)
        Assert.Equal("CLIENT_CONNECT", AddOn.GetCompany().CompanyDB)
        Assert.True(AddOn.GetCompany().Connected)
        Assert.Equal(0, DAL.B1Helper.ExecuteQuery("SELECT COUNT(*) FROM ""OACT""").Fields.Item(0).Value)
        Assert.Contains("StatusBar [smt_Warning] Connessione...", Azienda.Uscita.ToString())
    End Sub

    ''' <summary>A login the data API refuses stops the start with its description and code.</summary>
    <Fact>
    Public Sub Connect_LoginRifiutato_ErroreConDescrizioneECodice()
        Azienda.Client()
        Dim precedente = SAPbobsCOM.StandIn.CompanyDB
        SAPbobsCOM.StandIn.CompanyDB = ""

        Dim ex = Assert.Throws(Of ApplicationException)(Sub() AddOn.Connect("Connessione...", "", "0030002C0030002C0053"))
        SAPbobsCOM.StandIn.CompanyDB = precedente

        Assert.Equal("Errore nel metodo 'Connect': Errore in 'SetCompany': Company database not specified(-111)", ex.Message)
    End Sub

    ''' <summary>Connect again after Disconnect: the client is connected anew and the status bar shows the message.</summary>
    <Fact>
    Public Sub Connect_DopoDisconnect_Riconnette()
        Azienda.Client()

        AddOn.Disconnect("Arrestato.")
        AddOn.Connect("Riconnessione...", "", "0030002C0030")

        Assert.NotNull(AddOn.sboApp)
        Assert.True(AddOn.GetCompany().Connected)
        Assert.Contains("StatusBar [smt_Warning] Riconnessione...", Azienda.Uscita.ToString())
    End Sub

    ''' <summary>Removing a form type's filters keeps a filter added for all forms: its events still arrive on any form.</summary>
    <Fact>
    Public Sub RemoveEventFilters_FiltroPerTutteLeFormResta()
        Azienda.Client()
        Dim premuti As New List(Of String)
        Dim premuto As SAPbouiCOM._IApplicationEvents_ItemEventEventHandler =
            Sub(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef bubble As Boolean)
                If Not pVal.BeforeAction AndAlso pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then premuti.Add(pVal.FormTypeEx & " " & pVal.ItemUID)
            End Sub
        Dim fcp As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = "BRABENEX_TUTTE"
        fcp.XmlData = "<Application><forms><action type=""add""><form><items><action type=""add""><item uid=""btn"" type=""4""/></action></items></form></action></forms></Application>"
        AddOn.sboApp.Forms.AddEx(fcp)
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED)
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, "BRABENEX_ALTRA")

        AddOn.RemoveEventFilters("BRABENEX_ALTRA")
        AddHandler AddOn.sboApp.ItemEvent, premuto
        Try
            Azienda.Sessione("press BRABENEX_TUTTE btn")
        Finally
            RemoveHandler AddOn.sboApp.ItemEvent, premuto
        End Try

        Assert.Equal({"BRABENEX_TUTTE btn"}, premuti)
    End Sub

    ''' <summary>A session script types into the form and presses its button: the form's own handlers get the events.</summary>
    <Fact>
    Public Sub B1BaseUserForm_EventiDallaSessione()
        Azienda.Client()
        Dim frm As New ModuloProva()

        Azienda.Sessione("set BRABENEX_PROVA txtCodice C001", "press @last btnEsegui", "close " & frm.Uid)

        Assert.Equal({"btnEsegui=C001"}, frm.Premuti)
        Assert.Throws(Of Runtime.InteropServices.COMException)(Function() AddOn.sboApp.Forms.Item(frm.Uid))
    End Sub

    ''' <summary>
    ''' While a form has an owner, the owner's events are cancelled and the form comes back to the front: the owner's
    ''' Cancel does not close it. Closing one of two forms of a type keeps the filter the other's events need.
    ''' </summary>
    <Fact>
    Public Sub B1BaseUserForm_ProprietarioBloccato_FiltroDelTipoRestaPerGliAltri()
        Azienda.Client()
        Dim proprietario As New ModuloProva()
        Dim dialogo As New ModuloProva()
        dialogo.SetOwner(proprietario.Uid)

        Azienda.Sessione("press " & proprietario.Uid & " 2", "press " & proprietario.Uid & " btnEsegui")

        Assert.Equal("Prova", AddOn.sboApp.Forms.Item(proprietario.Uid).Title)
        Assert.Equal(dialogo.Uid, AddOn.sboApp.Forms.ActiveForm.UniqueID)
        Assert.Empty(proprietario.Premuti)

        Azienda.Sessione("close " & dialogo.Uid, "press " & proprietario.Uid & " btnEsegui")

        Assert.Equal({"btnEsegui="}, proprietario.Premuti)
    End Sub

    ''' <summary>The user data source behind an item: trailing blanks dropped on reading; an item with none is refused.</summary>
    <Fact>
    Public Sub UdsValue_SpaziFinaliTolti_ItemSenzaDataSourceRifiutato()
        Azienda.Client()
        Dim frm As New ModuloProva()

        frm.Imposta("txtCodice", "C001   ")

        Assert.Equal("C001", frm.Valore("txtCodice"))
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() frm.Imposta("lblCodice", "x"))
        Assert.Equal("Item type not supported by SetUdsValue", ex.Message)
        Assert.Throws(Of ApplicationException)(Function() frm.Valore("btnEsegui"))
    End Sub

    ''' <summary>The input box: the client's message box turned into a dialog; a blank value is refused, a value confirmed; Cancel gives "".</summary>
    <Fact>
    Public Sub InputBox_ValoreDalDialogo_AnnullaDaVuoto()
        Azienda.Client()
        Dim risposte As New List(Of String)
        Dim chiedi As SAPbouiCOM._IApplicationEvents_MenuEventEventHandler =
            Sub(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef bubble As Boolean)
                If Not pVal.BeforeAction AndAlso pVal.MenuUID = "1282" Then risposte.Add(UiUtils.InputBox("Codice?", "Codice"))
            End Sub
        AddHandler AddOn.sboApp.MenuEvent, chiedi
        ' As the add-on's start does: the main menu's clicks pass the filters the dialog sets and removes.
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_MENU_CLICK, "169")
        Try
            Azienda.Sessione("menu 1282", "press @last cmdConferm", "set @last txtInput X9", "press @last cmdConferm",
                             "menu 1282", "set @last txtInput Y1", "press @last cmdAnnulla")
        Finally
            RemoveHandler AddOn.sboApp.MenuEvent, chiedi
        End Try

        Assert.Equal({"X9", ""}, risposte)
        Assert.Contains("StatusBar [smt_Error] Inserire un valore.", Azienda.Uscita.ToString())
    End Sub

    ''' <summary>
    ''' A grid filled by a query on the company database and a matrix, read back as the add-on's .NET structures:
    ''' the grid's rows (numbers with '.', dates yyyyMMdd), the matrix's columns and cells.
    ''' </summary>
    <Fact>
    Public Sub ServiziDataTableEMatrix_GrigliaEMatriceInStrutture()
        Azienda.Client()
        Azienda.Esegui("INSERT INTO OVTG (Code, Name, Rate) VALUES ('I22', 'Iva 22%', 22.5)")
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (1, '2025', '20250101', 2025, 'Esercizio 2025')")
        Dim fcp As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = "BRABENEX_GRIGLIA"
        fcp.XmlData = "<Application><forms><action type=""add""><form><items><action type=""add"">" &
            "<item uid=""grd"" type=""128""/><item uid=""mtx"" type=""127""><specific><columns><action type=""add"">" &
            "<column uid=""Codice"" type=""16"" title=""Codice iva""/><column uid=""Aliquota"" type=""16"" title=""Aliquota""/>" &
            "</action></columns></specific></item></action></items></form></action></forms></Application>"
        Dim f = AddOn.sboApp.Forms.AddEx(fcp)
        Dim grd As SAPbouiCOM.Grid = f.Items.Item("grd").Specific
        grd.DataTable = f.DataSources.DataTables.Add("DT")
        grd.DataTable.ExecuteQuery("SELECT T0.""Code"", T0.""Rate"", T1.""FinancYear"" FROM ""OVTG"" T0, ""OACP"" T1")
        Dim mtx As SAPbouiCOM.Matrix = f.Items.Item("mtx").Specific
        mtx.AddRow(2)
        DirectCast(mtx.Columns.Item("Aliquota").Cells.Item(2).Specific, SAPbouiCOM.EditText).Value = "22.5"

        Dim dt = Servizi.ServiziDataTable.GetDotNetDataTable(grd.DataTable)
        Dim m = Servizi.ServiziMatrix.GetNetMatrix(mtx)

        Dim riga = Assert.Single(dt.Rows)
        Assert.Equal({"Code", "Rate", "FinancYear"}, riga.Cells.Select(Function(c) c.ColumnUid))
        Assert.Equal({"I22", "22.5", "20250101"}, riga.Cells.Select(Function(c) c.Value))
        Assert.Equal("mtx", m.UniqueID)
        Assert.Equal(1, m.GetColIndexByUniqueID("Aliquota"))
        Assert.Equal("Aliquota", m.ColumnsInfo(1).Title)
        Assert.Equal(2, m.Rows.Length)
        Assert.Equal("22.5", m.Rows(1).Columns(m.GetColIndexByUniqueID("Aliquota")).Value)
    End Sub

    ''' <summary>
    ''' A lookup through ChooseFromListHelper: the list shows the rows its conditions let through, the row chosen reaches
    ''' the caller, then the list's closing; the helper's own form goes shortly after.
    ''' </summary>
    <Fact>
    Public Sub ChooseFromListHelper_RigaScelta()
        Azienda.Client()
        Azienda.Esegui("INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C001', 'Rossi Srl', 'C')")
        Azienda.Esegui("INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('F001', 'Bianchi Spa', 'S')")
        Dim eventi As New List(Of String)
        Dim lista As New ChooseFromListHelper(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
        AddHandler lista.GetConditions, Sub(cfl As SAPbouiCOM.ChooseFromList)
                                            Dim condizioni = cfl.GetConditions()
                                            Dim c = condizioni.Add()
                                            c.Alias = "CardType"
                                            c.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
                                            c.CondVal = "S"
                                            cfl.SetConditions(condizioni)
                                        End Sub
        AddHandler lista.SelezioneEffettuata, Sub(e As SAPbouiCOM.ChooseFromListEvent) eventi.Add(CStr(e.SelectedObjects.GetValue("CardCode", 0)))
        AddHandler lista.CflFormClosed, Sub(istanza As ChooseFromListHelper) eventi.Add("chiusa")

        ' As the add-on's start does with the list forms recorded in @BRABENEX_CFLFRMTYPE (10001: business partners).
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, "10001")
        lista.Show()
        Azienda.Sessione("dump @last", "select @last 7 1", "press @last 1")

        Assert.Equal({"F001", "chiusa"}, eventi)
        Assert.Contains("1 rows", Azienda.Uscita.ToString())
        Dim aperta = Function() AddOn.sboApp.Forms.Cast(Of SAPbouiCOM.Form).Any(Function(f) f.TypeEx = "BRABENEX_CFLFAKEFORM")
        For i = 1 To 40
            If Not aperta() Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.False(aperta())
    End Sub

    ''' <summary>A linked object opened from the add-on: the client's form of the business partner, on its record; no key, no form.</summary>
    <Fact>
    Public Sub OpenBusinessObjectInApplication_FormDelClienteSulRecord()
        Azienda.Client()
        Azienda.Esegui("INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C001', 'Rossi Srl', 'C')")
        Dim aperti = AddOn.sboApp.Forms.Count

        AddOn.OpenBusinessObjectInApplication("", SAPbouiCOM.BoLinkedObject.lf_BusinessPartner)
        Assert.Equal(aperti, AddOn.sboApp.Forms.Count)

        AddOn.OpenBusinessObjectInApplication("C001", SAPbouiCOM.BoLinkedObject.lf_BusinessPartner)

        Dim bp = AddOn.sboApp.Forms.Cast(Of SAPbouiCOM.Form).Single(Function(f) f.TypeEx = "134")
        Assert.Equal(aperti + 1, AddOn.sboApp.Forms.Count)
        Assert.Equal("Rossi Srl", DirectCast(bp.Items.Item("7").Specific, SAPbouiCOM.EditText).Value)
        Assert.Equal(SAPbouiCOM.BoFormMode.fm_OK_MODE, bp.Mode)
    End Sub

End Class
