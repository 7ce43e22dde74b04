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
        "<item uid=""btnEsegui"" type=""4""><specific caption=""Esegui""/></item>" &
        "<item uid=""2"" type=""4""><specific caption=""Annulla""/></item>" &
        "</action></items></form></action></forms></Application>"

    ''' <summary>A screen of the add-on: a form made by B1BaseUserForm, recording what its events bring.</summary>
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

        Public ReadOnly Property Codice As String
            Get
                Return GetUdsValue("txtCodice")
            End Get
        End Property

        Private Sub Dopo(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles MyBase.AfterItemAction
            If pVal.EventType = SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED Then Premuti.Add(pVal.ItemUID & "=" & GetUdsValue("txtCodice"))
        End Sub
    End Class

    ''' <summary>The start: the client's connection string, then the data API on the company the client is logged in.</summary>
    <Fact>
    Public Sub Connect_ApplicazioneECompanyDelClient()
        Dim app = Azienda.Client()

        Assert.NotNull(app)
        Assert.True(AddOn.Connected)
        Assert.Equal(SAPbobsCOM.StandIn.CompanyDB, AddOn.GetCompany().CompanyDB)
        Assert.True(AddOn.GetCompany().Connected)
        Assert.Contains("Avvio in corso...", Azienda.Uscita.ToString())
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

    ''' <summary>The input box: the client's message box turned into a dialog; a blank value is refused, a value confirmed.</summary>
    <Fact>
    Public Sub InputBox_ValoreDalDialogo()
        Azienda.Client()
        Dim risposta As String = Nothing
        AddHandler AddOn.sboApp.MenuEvent, Sub(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef bubble As Boolean)
                                                 If Not pVal.BeforeAction AndAlso pVal.MenuUID = "1282" Then risposta = UiUtils.InputBox("Codice?", "Codice")
                                             End Sub

        Azienda.Sessione("menu 1282", "press @last cmdConferm", "set @last txtInput X9", "press @last cmdConferm", "dump @last")

        Assert.Equal("X9", risposta)
        Assert.Contains("Inserire un valore.", Azienda.Uscita.ToString())
    End Sub

End Class
