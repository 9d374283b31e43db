<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgBOM
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
    If Disposing Then
        If Not components Is Nothing Then
            components.Dispose()
        End If
    End If
    MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Public WithEvents BtnCancel As System.Windows.Forms.Button
    Public WithEvents BtnOK As System.Windows.Forms.Button
    Public WithEvents CbRun As System.Windows.Forms.ComboBox
    Public WithEvents CbLayout As System.Windows.Forms.ComboBox
    Public WithEvents ChkLabel As System.Windows.Forms.CheckBox
    Public WithEvents ChkGroup As System.Windows.Forms.CheckBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.CbRun = New System.Windows.Forms.ComboBox
        Me.CbLayout = New System.Windows.Forms.ComboBox
        Me.ChkLabel = New System.Windows.Forms.CheckBox
        Me.ChkGroup = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.DlgSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(280, 96)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "MSG201"
        Me.BtnCancel.UseVisualStyleBackColor = False
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOK.Location = New System.Drawing.Point(200, 96)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'CbRun
        '
        Me.CbRun.BackColor = System.Drawing.SystemColors.Window
        Me.CbRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbRun.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbRun.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbRun.Location = New System.Drawing.Point(119, 21)
        Me.CbRun.Name = "CbRun"
        Me.CbRun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbRun.Size = New System.Drawing.Size(231, 21)
        Me.CbRun.TabIndex = 3
        '
        'CbLayout
        '
        Me.CbLayout.BackColor = System.Drawing.SystemColors.Window
        Me.CbLayout.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbLayout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbLayout.Location = New System.Drawing.Point(119, 49)
        Me.CbLayout.Name = "CbLayout"
        Me.CbLayout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbLayout.Size = New System.Drawing.Size(231, 21)
        Me.CbLayout.TabIndex = 5
        '
        'ChkLabel
        '
        Me.ChkLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ChkLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkLabel.Location = New System.Drawing.Point(16, 104)
        Me.ChkLabel.Name = "ChkLabel"
        Me.ChkLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkLabel.Size = New System.Drawing.Size(181, 21)
        Me.ChkLabel.TabIndex = 7
        Me.ChkLabel.Text = "MSG1715"
        Me.ChkLabel.UseVisualStyleBackColor = False
        Me.ChkLabel.Visible = False
        '
        'ChkGroup
        '
        Me.ChkGroup.BackColor = System.Drawing.SystemColors.Control
        Me.ChkGroup.Checked = True
        Me.ChkGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkGroup.Location = New System.Drawing.Point(16, 80)
        Me.ChkGroup.Name = "ChkGroup"
        Me.ChkGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkGroup.Size = New System.Drawing.Size(181, 21)
        Me.ChkGroup.TabIndex = 6
        Me.ChkGroup.Text = "MSG1714"
        Me.ChkGroup.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(14, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(98, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "MSG1712"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(14, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(98, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "MSG1711"
        '
        'DlgBOM
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(363, 136)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.CbRun)
        Me.Controls.Add(Me.CbLayout)
        Me.Controls.Add(Me.ChkLabel)
        Me.Controls.Add(Me.ChkGroup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgBOM"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG1700"
        Me.ResumeLayout(False)

    End Sub
	
    Friend WithEvents DlgSaveFile As System.Windows.Forms.SaveFileDialog
#End Region 
End Class
