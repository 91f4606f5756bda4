Partial Class CFFMeasurement
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lvw_Values As System.Windows.Forms.ListView
    Friend WithEvents col_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents btn_Read As JALDETO.GUI.Controls.CJaldetoButton
    Friend WithEvents lbl_Error As JALDETO.GUI.Controls.CJaldetoLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvw_Values = New System.Windows.Forms.ListView
        Me.col_Name = New System.Windows.Forms.ColumnHeader
        Me.col_Value = New System.Windows.Forms.ColumnHeader
        Me.btn_Read = New JALDETO.GUI.Controls.CJaldetoButton
        Me.lbl_Error = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
        Me.CJaldetoProgressBar1.Visible = False
        '
        'lvw_Values
        '
        Me.lvw_Values.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_Name, Me.col_Value})
        Me.lvw_Values.FullRowSelect = True
        Me.lvw_Values.Location = New System.Drawing.Point(8, 48)
        Me.lvw_Values.Name = "lvw_Values"
        Me.lvw_Values.Size = New System.Drawing.Size(560, 160)
        Me.lvw_Values.TabIndex = 4
        Me.lvw_Values.View = System.Windows.Forms.View.Details
        '
        'col_Name
        '
        Me.col_Name.Text = "COL_Parameter"
        Me.col_Name.Width = 240
        '
        'col_Value
        '
        Me.col_Value.Text = "COL_Value"
        Me.col_Value.Width = 300
        '
        'btn_Read
        '
        Me.btn_Read.Location = New System.Drawing.Point(8, 216)
        Me.btn_Read.Name = "btn_Read"
        Me.btn_Read.Size = New System.Drawing.Size(128, 23)
        Me.btn_Read.TabIndex = 5
        Me.btn_Read.Text = "BTN_Read"
        '
        'lbl_Error
        '
        Me.lbl_Error.Caption = ""
        Me.lbl_Error.ForeColor = System.Drawing.Color.Red
        Me.lbl_Error.Location = New System.Drawing.Point(144, 216)
        Me.lbl_Error.Name = "lbl_Error"
        Me.lbl_Error.Size = New System.Drawing.Size(424, 40)
        Me.lbl_Error.TabIndex = 6
        Me.lbl_Error.TranslatorKey = ""
        '
        'CFFMeasurement
        '
        Me.Controls.Add(Me.lbl_Error)
        Me.Controls.Add(Me.btn_Read)
        Me.Controls.Add(Me.lvw_Values)
        Me.Name = "CFFMeasurement"
        Me.TranslatorKey = "FFMeasurement"
        Me.ResumeLayout(False)

    End Sub

End Class
