Namespace UI.Utils
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImpostazioniVisualizzaImmagini
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.btePercorsoEditor = New DevExpress.XtraEditors.ButtonEdit()
        Me.bdsParametri = New System.Windows.Forms.BindingSource(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnAnnulla = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSalva = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.btePercorsoEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsParametri, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelControl1
        '
        Me.LabelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl1.Location = New System.Drawing.Point(5, 35)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "Percorso editor"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.btePercorsoEditor)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(549, 79)
        Me.GroupControl1.TabIndex = 3
        Me.GroupControl1.Text = "Editor esterno"
        '
        'btePercorsoEditor
        '
        Me.btePercorsoEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btePercorsoEditor.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bdsParametri, "PercorsoEditorEsterno", True))
        Me.btePercorsoEditor.Location = New System.Drawing.Point(84, 32)
        Me.btePercorsoEditor.Name = "btePercorsoEditor"
        Me.btePercorsoEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.btePercorsoEditor.Properties.ReadOnly = True
        Me.btePercorsoEditor.Size = New System.Drawing.Size(460, 20)
        Me.btePercorsoEditor.TabIndex = 1
        '
        'bdsParametri
        '
        Me.bdsParametri.DataSource = GetType(PRINOFEN.Common.Core.ParametriVisualizzatoreImmagini)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Programma|*.exe"
        Me.OpenFileDialog1.ShowHelp = True
        Me.OpenFileDialog1.Title = "Editor immagini"
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Location = New System.Drawing.Point(481, 111)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(75, 23)
        Me.btnAnnulla.TabIndex = 4
        Me.btnAnnulla.Text = "Annulla"
        '
        'btnSalva
        '
        Me.btnSalva.Location = New System.Drawing.Point(400, 111)
        Me.btnSalva.Name = "btnSalva"
        Me.btnSalva.Size = New System.Drawing.Size(75, 23)
        Me.btnSalva.TabIndex = 4
        Me.btnSalva.Text = "Salva"
        '
        'frmImpostazioniVisualizzaImmagini
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(573, 146)
        Me.Controls.Add(Me.btnSalva)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImpostazioniVisualizzaImmagini"
        Me.Text = "Impostazioni"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.btePercorsoEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsParametri, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents bdsParametri As BindingSource
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btePercorsoEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents btnAnnulla As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSalva As DevExpress.XtraEditors.SimpleButton
End Class
End Namespace
