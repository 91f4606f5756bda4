Partial Class CFFParameterProtection
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cbx_Protection As System.Windows.Forms.ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lbl_Description As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents lbl_Protection As JALDETO.GUI.Controls.CJaldetoLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl_Description = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.lbl_Protection = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.cbx_Protection = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
        Me.CJaldetoProgressBar1.Steps = 1
        '
        'lbl_Description
        '
        Me.lbl_Description.Caption = "Description"
        Me.lbl_Description.Location = New System.Drawing.Point(8, 48)
        Me.lbl_Description.Name = "lbl_Description"
        Me.lbl_Description.Size = New System.Drawing.Size(560, 80)
        Me.lbl_Description.TabIndex = 4
        Me.lbl_Description.TranslatorKey = ""
        '
        'lbl_Protection
        '
        Me.lbl_Protection.Caption = "lbl_Protection"
        Me.lbl_Protection.Location = New System.Drawing.Point(8, 136)
        Me.lbl_Protection.Name = "lbl_Protection"
        Me.lbl_Protection.Size = New System.Drawing.Size(128, 24)
        Me.lbl_Protection.TabIndex = 5
        Me.lbl_Protection.TranslatorKey = "LBL_Protection"
        '
        'cbx_Protection
        '
        Me.cbx_Protection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_Protection.Location = New System.Drawing.Point(144, 136)
        Me.cbx_Protection.Name = "cbx_Protection"
        Me.cbx_Protection.Size = New System.Drawing.Size(152, 21)
        Me.cbx_Protection.TabIndex = 6
        '
        'CFFParameterProtection
        '
        Me.Controls.Add(Me.cbx_Protection)
        Me.Controls.Add(Me.lbl_Protection)
        Me.Controls.Add(Me.lbl_Description)
        Me.Name = "CFFParameterProtection"
        Me.Steps = 1
        Me.TranslatorKey = "ParameterProtection"
        Me.Controls.SetChildIndex(Me.lbl_Description, 0)
        Me.Controls.SetChildIndex(Me.lbl_Protection, 0)
        Me.Controls.SetChildIndex(Me.cbx_Protection, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
