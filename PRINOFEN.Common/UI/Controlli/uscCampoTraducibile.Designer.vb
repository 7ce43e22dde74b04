Namespace UI.Controlli
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uscCampoTraducibile
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Tb_Image_Options1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.txtCampo = New DevExpress.XtraEditors.ButtonEdit()
        Me.bdsCampoTraducibile = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.txtCampo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bdsCampoTraducibile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtCampo
        '
        Me.txtCampo.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.bdsCampoTraducibile, "ValoreStandard", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtCampo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCampo.Location = New System.Drawing.Point(0, 0)
        Me.txtCampo.Name = "txtCampo"
        Tb_Image_Options1.Image = My.Resources.Resources.language_skills_icon_14
        Me.txtCampo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, Tb_Image_Options1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "Traduzioni...", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.txtCampo.Properties.MaxLength = 50
        Me.txtCampo.Size = New System.Drawing.Size(284, 20)
        Me.txtCampo.TabIndex = 1
        '
        'bdsCampoTraducibile
        '
        Me.bdsCampoTraducibile.DataSource = GetType(PRINOFEN.Common.Core.CampoTraducibile)
        '
        'uscCampoTraducibile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtCampo)
        Me.Name = "uscCampoTraducibile"
        Me.Size = New System.Drawing.Size(284, 35)
        CType(Me.txtCampo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bdsCampoTraducibile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtCampo As DevExpress.XtraEditors.ButtonEdit
    Private WithEvents bdsCampoTraducibile As BindingSource
End Class
End Namespace
