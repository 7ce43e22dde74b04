Imports VELLANIA.Common.Servizi

Namespace UI
''' <summary>
''' Utilita' generiche di interfaccia. 
''' </summary>
''' <remarks>Parallelo a {B1Utils} della ProjectModules.</remarks>
Public Class UiUtils

    ''' <summary>
    ''' Mette una finestra Messagebox di prima in standby e la sostituisce con quella appena aperta.
    ''' </summary>
    ''' <param name="application">Applicazione SboB1.</param>
    ''' <param name="formUID">ID della finestra (lato client SBO) da cui l'operazione viene eseguita.</param>
    ''' <param name="formXml">Xml da inoltrare a SBO per creare la finestra di messaggio.</param>
    Public Shared Sub SetMsgBoxAsMyModalForm(ByRef application As SAPbouiCOM.Application, _
                            formUID As String, formXml As String)
        'per tutti gli elementi nella finestra figlia, li nascondo
        For Each objItem As SAPbouiCOM.Item In application.Forms.Item(formUID).Items
            ' All items of the existing form are hidden first. The batch below then updates that
            ' same form instead of opening a new one.
            objItem.Visible = False
        Next
        'per creare la form devo caricare un documento con la action add
        'e setto il titolo con lo stesso della corrispondente MdiForm
        Dim formXmlDoc As New Xml.XmlDocument
        formXmlDoc.InnerXml = formXml
        ' formXml must contain an action with a type attribute and a form with uid and title
        ' attributes. If a node is missing, SelectSingleNode returns Nothing and the assignment
        ' throws NullReferenceException.
        formXmlDoc.SelectSingleNode("Application/forms/action/@type").Value = "update" 'in update non compare in MDI
        ' Pointing the uid at formUID makes the update apply to the form the call came from.
        formXmlDoc.SelectSingleNode("Application/forms/action/form/@uid").Value = formUID
        application.Forms.Item(formUID).Title = formXmlDoc.SelectSingleNode("Application/forms/action/form/@title").Value

        application.LoadBatchActions(formXmlDoc.InnerXml)
    End Sub


    ''' <summary>
    ''' Simula l'inputbox di MsAccess con la frmInputBox.
    ''' </summary>
    Public Shared Function InputBox(ByVal message As String, _
                                Optional ByVal label As String = "Valore", _
                                Optional ByVal pDefault As String = "", _
                                Optional ByVal dataType As SAPbouiCOM.BoDataType = SAPbouiCOM.BoDataType.dt_SHORT_TEXT, _
                                Optional ByVal length As Integer = 250, _
                                Optional ByVal passwordChar As String = "", _
                                Optional ByVal defaultButton As String = "") As String

        Dim frm As New frmInputBox(message, label, pDefault, dataType, length, passwordChar, defaultButton)
        Return frm.Value
    End Function

    ''' <summary>
    ''' Centra la finestra nel campo visuale di s.a.p..
    ''' </summary>
    ''' <param name="form">Finestra form da spostare al centro.</param>
    Public Shared Sub CentraForm(ByVal form As SAPbouiCOM.Form)
        ' The form is centred horizontally but placed at a quarter of the free space vertically.
        ' With a 1200x800 desktop and a 600x400 form this gives Left 300 and Top 100. Integer
        ' division drops any fraction.
        form.Left = (AddOn.sboApp.Desktop.Width - form.Width) \ 2
        form.Top = (AddOn.sboApp.Desktop.Height - form.Height) \ 4
    End Sub

    ''' <summary>
    ''' Logging comes first, so the exception is recorded even if showing the messages fails. The
    ''' message box shows ex.ToString, stack trace included.
    ''' </summary>
    Public Shared Sub ShowAndLogGeneralException(ex As Exception)
        ServiziLog.LogException(ex)
        AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        AddOn.sboApp.MessageBox("Errore durante l'operazione." + ex.ToString)
    End Sub

    Public Shared Function EnableAdaptFontSizeInFormXmlData(xmlFormData As String) As String
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml(xmlFormData)

        Dim formNode As Xml.XmlNode = doc.SelectSingleNode("/Application/forms/action/form")
        Dim adaptFontAttribute As Xml.XmlAttribute = doc.CreateAttribute("AdaptFontSize")
        adaptFontAttribute.Value = "1"

        ' Only the first form node gets the attribute, and Append replaces an existing
        ' AdaptFontSize attribute. If there is no form node, formNode is Nothing and this line
        ' throws.
        formNode.Attributes.Append(adaptFontAttribute)

        Return doc.OuterXml
    End Function

End Class
End Namespace
