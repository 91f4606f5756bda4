Partial Class CZeroCalibration
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cbx_CalibType As System.Windows.Forms.ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lbl_CurrentStepDescription As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    Friend WithEvents lbl_CalibType As JALDETO.GUI.Controls.CJaldetoLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl_CurrentStepDescription = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.lbl_CalibType = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.cbx_CalibType = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
        Me.CJaldetoProgressBar1.Steps = 2
        '
        'lbl_CurrentStepDescription
        '
        Me.lbl_CurrentStepDescription.Caption = "CurrentStepDescription"
        Me.lbl_CurrentStepDescription.Location = New System.Drawing.Point(8, 48)
        Me.lbl_CurrentStepDescription.Name = "lbl_CurrentStepDescription"
        Me.lbl_CurrentStepDescription.Size = New System.Drawing.Size(560, 80)
        Me.lbl_CurrentStepDescription.TabIndex = 4
        Me.lbl_CurrentStepDescription.TranslatorKey = ""
        '
        'lbl_CalibType
        '
        Me.lbl_CalibType.Caption = "lbl_CalibrationType"
        Me.lbl_CalibType.Location = New System.Drawing.Point(8, 168)
        Me.lbl_CalibType.Name = "lbl_CalibType"
        Me.lbl_CalibType.Size = New System.Drawing.Size(128, 24)
        Me.lbl_CalibType.TabIndex = 5
        Me.lbl_CalibType.TranslatorKey = "LBL_CalibrationType"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 136)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(560, 23)
        Me.ProgressBar1.TabIndex = 6
        '
        'cbx_CalibType
        '
        Me.cbx_CalibType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_CalibType.Location = New System.Drawing.Point(144, 168)
        Me.cbx_CalibType.Name = "cbx_CalibType"
        Me.cbx_CalibType.Size = New System.Drawing.Size(152, 21)
        Me.cbx_CalibType.TabIndex = 7
        '
        'CZeroCalibration
        '
        Me.Controls.Add(Me.cbx_CalibType)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lbl_CalibType)
        Me.Controls.Add(Me.lbl_CurrentStepDescription)
        Me.Name = "CZeroCalibration"
        Me.Steps = 2
        Me.TranslatorKey = "ZeroCalibration"
        Me.Controls.SetChildIndex(Me.lbl_CurrentStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lbl_CalibType, 0)
        Me.Controls.SetChildIndex(Me.ProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.cbx_CalibType, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
