' Shows a Crystal Reports document in a Windows Forms viewer hosted by the SAPDotNetForm base.
' InitComponents binds whatever the Report property holds at that moment, so the report must be
' assigned first. It also counts the pages and puts the title on the viewer's tab. Clicks on
' hyperlinks written as an OpenBO XML element open that business object in the application.
' FormClosed disposes the report before the base class closes.
Imports CrystalDecisions.CrystalReports.Engine

Namespace UI
	Partial Public Class CrystalViewer
		Inherits SAPDotNetForm

#Region " Costanti "
		Private Const FORM_TYPE As String = "BRABENEX_AnteprimaStampa"
#End Region

#Region " Variabili "
		Private layoutCode As String
		Private reportDoc As ReportDocument 'Report da visualizzare.
		Private _TotalPages As Integer

#End Region

#Region " Proprietà "
		Public ReadOnly Property TotalPages() As Integer
			Get
				Return _TotalPages
			End Get
		End Property
#End Region

#Region " New "
		Public Sub New(ByVal reportTitle As String, ByVal layoutCode As String)

			MyBase.New(False, FORM_TYPE, "", reportTitle)

			Me.layoutCode = layoutCode
		End Sub
#End Region

#Region " FormClosed "
		Protected Overrides Sub FormClosed()

			' The report is disposed before MyBase.FormClosed runs, and only if one was assigned.
			If (Not reportDoc Is Nothing) Then
				reportDoc.Dispose()
			End If

			MyBase.FormClosed()
		End Sub

#End Region

#Region " InitComponents "
		Protected Overrides Sub InitComponents()

			InitializeComponent()

			Me.reportViewer.ReportSource = reportDoc

			' The page count is found by jumping to the last page and reading its number. For a
			' 12-page report this gives 12, and the viewer then returns to page 1.
			Me.reportViewer.ShowLastPage()
			_TotalPages = Me.reportViewer.GetCurrentPageNumber
			Me.reportViewer.ShowFirstPage()

			SetReportName(_Titolo)
		End Sub

#End Region

		' Gestioner l'hyperlink su database!
		Private Sub reportViewer_ClickPage(ByVal sender As Object, ByVal e As CrystalDecisions.Windows.Forms.PageMouseEventArgs) Handles reportViewer.ClickPage

			If Not (e.ObjectInfo.Hyperlink Is Nothing) Then

				Dim linkValue As String = e.ObjectInfo.Hyperlink.Trim

                ' A link such as <OpenBO Type='13' Entry='42'/> passes these checks. Any other
                ' hyperlink is left for the viewer to handle.
                If (linkValue.StartsWith("<") AndAlso linkValue.EndsWith(">") AndAlso linkValue.ToUpper.Contains("OPENBO")) Then

                    ' Marks the click as handled before parsing, so a malformed OpenBO link is not
                    ' followed by the viewer either.
                    e.Handled = True
                    Dim xmlNode As New Xml.XmlDocument
                    ' With no resolver, parsing does not fetch external entities or DTDs.
                    xmlNode.XmlResolver = Nothing

                    Try
                        xmlNode.InnerXml = linkValue
                    Catch ex As Exception
                        AddOn.StatusBarMsg("Sintassi collegamento errata. Il formato corretto è: '<OpenBO Type='ObjType' Entry='ObjEntry'/>'." + ex.Message, SAPbouiCOM.BoMessageTime.bmt_Medium, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                        Exit Sub
                    End Try

                    Try
                        ' The Entry attribute is passed first and Type second. A missing attribute
                        ' raises an exception that the Catch below shows in the status bar.
                        AddOn.OpenBusinessObjectInApplication(xmlNode.FirstChild.Attributes("Entry").Value, xmlNode.FirstChild.Attributes("Type").Value)
                    Catch ex As Exception
                        AddOn.StatusBarMsg(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    End Try

                End If

            End If

        End Sub

		Private Sub SetReportName(ByVal newName As String)

			' Trova il TabControl
			For Each c As Control In Me.reportViewer.Controls
				' Exit For leaves only the inner loop, so every PageView child is searched and the
				' first tab of each TabControl found gets the new name.
				If TypeOf (c) Is CrystalDecisions.Windows.Forms.PageView Then
					For Each c2 As Control In c.Controls
						If TypeOf (c2) Is TabControl Then
							c2.Controls.Item(0).Text = newName
							Exit For
						End If
					Next

				End If
			Next

		End Sub

#Region " Properties "
		''' <summary>
		''' Proprietà del documento di Crystal da visualizzare.
		''' </summary>
		''' <value>Il documento di Crystal da visualizzare.</value>
		Public Property Report() As ReportDocument
			Get
				Return reportDoc
			End Get
			Set(ByVal value As ReportDocument)
				reportDoc = value
			End Set
		End Property

#End Region

		Public Overrides Sub LoadToSap()
			' Adds nothing to the base behaviour.
			MyBase.LoadToSap()
		End Sub

	End Class
End Namespace
