Namespace UI
	Partial Class CrystalViewer

		Private components As System.ComponentModel.IContainer
		Private WithEvents reportViewer As CrystalDecisions.Windows.Forms.CrystalReportViewer

#Region " Dispose "
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)

			If disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If

			MyBase.Dispose(disposing)
		End Sub
#End Region

#Region " Component Designer generated code "
        'Required by the Windows Form Designer
		Private Sub InitializeComponent()
			Me.reportViewer = New CrystalDecisions.Windows.Forms.CrystalReportViewer
			Me.SuspendLayout()
			'
			'reportViewer
			'
			Me.reportViewer.ActiveViewIndex = -1
			Me.reportViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
			Me.reportViewer.Cursor = System.Windows.Forms.Cursors.Default
			Me.reportViewer.DisplayBackgroundEdge = False
			Me.reportViewer.Dock = System.Windows.Forms.DockStyle.Fill
			Me.reportViewer.Location = New System.Drawing.Point(0, 0)
			Me.reportViewer.Name = "reportViewer"
			Me.reportViewer.ShowParameterPanelButton = False
			Me.reportViewer.ShowRefreshButton = False
			Me.reportViewer.Size = New System.Drawing.Size(750, 645)
			Me.reportViewer.TabIndex = 0
			Me.reportViewer.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
			'
			'CrystalViewer
			'
            Me.Controls.Add(Me.reportViewer)
            Me.Name = "CrystalViewer"
			Me.Size = New System.Drawing.Size(750, 645)
			Me.ResumeLayout(False)

		End Sub

#End Region

	End Class
End Namespace
