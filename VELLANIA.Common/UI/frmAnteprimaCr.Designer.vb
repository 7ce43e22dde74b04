Namespace UI

Partial Class frmAnteprimaCr

	Friend WithEvents Crv As CrystalDecisions.Windows.Forms.CrystalReportViewer

	Private Sub InitializeComponent()
		Me.Crv = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
		Me.SuspendLayout()
		'
		'Crv
		'
		Me.Crv.ActiveViewIndex = -1
		Me.Crv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Crv.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
		Me.Crv.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Crv.Location = New System.Drawing.Point(0, 0)
		Me.Crv.Name = "Crv"
		Me.Crv.SelectionFormula = ""
		Me.Crv.Size = New System.Drawing.Size(333, 283)
		Me.Crv.TabIndex = 0
		Me.Crv.ViewTimeSelectionFormula = ""
		'
		'frmAnteprimaCr
		'
		Me.Controls.Add(Me.Crv)
		Me.Name = "frmAnteprimaCr"
		Me.Size = New System.Drawing.Size(333, 283)
		Me.ResumeLayout(False)

	End Sub

End Class

End Namespace
