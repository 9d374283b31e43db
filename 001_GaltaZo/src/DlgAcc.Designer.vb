<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgAcc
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
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents Msg As System.Windows.Forms.Label
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents CbProp As System.Windows.Forms.ComboBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents Img As System.Windows.Forms.PictureBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.OptUtil5 = New System.Windows.Forms.RadioButton
        Me.OptUtil4 = New System.Windows.Forms.RadioButton
        Me.OptUtil3 = New System.Windows.Forms.RadioButton
        Me.OptUtil2 = New System.Windows.Forms.RadioButton
        Me.OptUtil1 = New System.Windows.Forms.RadioButton
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.OptAcc5 = New System.Windows.Forms.RadioButton
        Me.OptAcc4 = New System.Windows.Forms.RadioButton
        Me.OptAcc3 = New System.Windows.Forms.RadioButton
        Me.OptAcc2 = New System.Windows.Forms.RadioButton
        Me.OptAcc1 = New System.Windows.Forms.RadioButton
        Me.Msg = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.CbProp = New System.Windows.Forms.ComboBox
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.Img = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Frame1.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.Frame2.SuspendLayout()
        CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(374, 350)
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
        Me.BtnOK.Location = New System.Drawing.Point(294, 350)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.OptUtil5)
        Me.Frame1.Controls.Add(Me.OptUtil4)
        Me.Frame1.Controls.Add(Me.OptUtil3)
        Me.Frame1.Controls.Add(Me.OptUtil2)
        Me.Frame1.Controls.Add(Me.OptUtil1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(7, 7)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(259, 133)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG1001"
        '
        'OptUtil5
        '
        Me.OptUtil5.Location = New System.Drawing.Point(9, 106)
        Me.OptUtil5.Name = "OptUtil5"
        Me.OptUtil5.Size = New System.Drawing.Size(234, 21)
        Me.OptUtil5.TabIndex = 4
        Me.OptUtil5.TabStop = True
        Me.OptUtil5.Text = "Util5"
        Me.OptUtil5.UseVisualStyleBackColor = True
        Me.OptUtil5.Visible = False
        '
        'OptUtil4
        '
        Me.OptUtil4.Location = New System.Drawing.Point(9, 85)
        Me.OptUtil4.Name = "OptUtil4"
        Me.OptUtil4.Size = New System.Drawing.Size(234, 21)
        Me.OptUtil4.TabIndex = 3
        Me.OptUtil4.TabStop = True
        Me.OptUtil4.Text = "Util4"
        Me.OptUtil4.UseVisualStyleBackColor = True
        Me.OptUtil4.Visible = False
        '
        'OptUtil3
        '
        Me.OptUtil3.Location = New System.Drawing.Point(9, 64)
        Me.OptUtil3.Name = "OptUtil3"
        Me.OptUtil3.Size = New System.Drawing.Size(234, 21)
        Me.OptUtil3.TabIndex = 2
        Me.OptUtil3.TabStop = True
        Me.OptUtil3.Text = "Util3"
        Me.OptUtil3.UseVisualStyleBackColor = True
        Me.OptUtil3.Visible = False
        '
        'OptUtil2
        '
        Me.OptUtil2.Location = New System.Drawing.Point(9, 43)
        Me.OptUtil2.Name = "OptUtil2"
        Me.OptUtil2.Size = New System.Drawing.Size(234, 21)
        Me.OptUtil2.TabIndex = 1
        Me.OptUtil2.TabStop = True
        Me.OptUtil2.Text = "Util2"
        Me.OptUtil2.UseVisualStyleBackColor = True
        Me.OptUtil2.Visible = False
        '
        'OptUtil1
        '
        Me.OptUtil1.Location = New System.Drawing.Point(9, 22)
        Me.OptUtil1.Name = "OptUtil1"
        Me.OptUtil1.Size = New System.Drawing.Size(234, 21)
        Me.OptUtil1.TabIndex = 0
        Me.OptUtil1.TabStop = True
        Me.OptUtil1.Text = "Util1"
        Me.OptUtil1.UseVisualStyleBackColor = True
        Me.OptUtil1.Visible = False
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.OptAcc5)
        Me.Frame4.Controls.Add(Me.OptAcc4)
        Me.Frame4.Controls.Add(Me.OptAcc3)
        Me.Frame4.Controls.Add(Me.OptAcc2)
        Me.Frame4.Controls.Add(Me.OptAcc1)
        Me.Frame4.Controls.Add(Me.Msg)
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Location = New System.Drawing.Point(7, 203)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(441, 140)
        Me.Frame4.TabIndex = 5
        Me.Frame4.TabStop = False
        Me.Frame4.Text = "MSG1404"
        '
        'OptAcc5
        '
        Me.OptAcc5.Location = New System.Drawing.Point(9, 106)
        Me.OptAcc5.Name = "OptAcc5"
        Me.OptAcc5.Size = New System.Drawing.Size(418, 21)
        Me.OptAcc5.TabIndex = 4
        Me.OptAcc5.TabStop = True
        Me.OptAcc5.Text = "Acc5"
        Me.OptAcc5.UseVisualStyleBackColor = True
        Me.OptAcc5.Visible = False
        '
        'OptAcc4
        '
        Me.OptAcc4.Location = New System.Drawing.Point(9, 85)
        Me.OptAcc4.Name = "OptAcc4"
        Me.OptAcc4.Size = New System.Drawing.Size(418, 21)
        Me.OptAcc4.TabIndex = 3
        Me.OptAcc4.TabStop = True
        Me.OptAcc4.Text = "Acc4"
        Me.OptAcc4.UseVisualStyleBackColor = True
        Me.OptAcc4.Visible = False
        '
        'OptAcc3
        '
        Me.OptAcc3.Location = New System.Drawing.Point(9, 64)
        Me.OptAcc3.Name = "OptAcc3"
        Me.OptAcc3.Size = New System.Drawing.Size(418, 21)
        Me.OptAcc3.TabIndex = 2
        Me.OptAcc3.TabStop = True
        Me.OptAcc3.Text = "Acc3"
        Me.OptAcc3.UseVisualStyleBackColor = True
        Me.OptAcc3.Visible = False
        '
        'OptAcc2
        '
        Me.OptAcc2.Location = New System.Drawing.Point(9, 43)
        Me.OptAcc2.Name = "OptAcc2"
        Me.OptAcc2.Size = New System.Drawing.Size(418, 21)
        Me.OptAcc2.TabIndex = 1
        Me.OptAcc2.TabStop = True
        Me.OptAcc2.Text = "Acc2"
        Me.OptAcc2.UseVisualStyleBackColor = True
        Me.OptAcc2.Visible = False
        '
        'OptAcc1
        '
        Me.OptAcc1.Location = New System.Drawing.Point(9, 22)
        Me.OptAcc1.Name = "OptAcc1"
        Me.OptAcc1.Size = New System.Drawing.Size(418, 21)
        Me.OptAcc1.TabIndex = 0
        Me.OptAcc1.TabStop = True
        Me.OptAcc1.Text = "Acc1"
        Me.OptAcc1.UseVisualStyleBackColor = True
        Me.OptAcc1.Visible = False
        '
        'Msg
        '
        Me.Msg.BackColor = System.Drawing.SystemColors.Control
        Me.Msg.Cursor = System.Windows.Forms.Cursors.Default
        Me.Msg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Msg.Location = New System.Drawing.Point(9, 22)
        Me.Msg.Name = "Msg"
        Me.Msg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Msg.Size = New System.Drawing.Size(418, 56)
        Me.Msg.TabIndex = 5
        Me.Msg.Visible = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.CbProp)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(7, 147)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(259, 49)
        Me.Frame2.TabIndex = 3
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG1002"
        '
        'CbProp
        '
        Me.CbProp.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp.Location = New System.Drawing.Point(9, 19)
        Me.CbProp.Name = "CbProp"
        Me.CbProp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp.Size = New System.Drawing.Size(238, 21)
        Me.CbProp.TabIndex = 0
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Enabled = False
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(273, 147)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(175, 49)
        Me.Frame3.TabIndex = 4
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "MSG1003"
        '
        'Img
        '
        Me.Img.Cursor = System.Windows.Forms.Cursors.Default
        Me.Img.Location = New System.Drawing.Point(273, 35)
        Me.Img.Name = "Img"
        Me.Img.Size = New System.Drawing.Size(175, 105)
        Me.Img.TabIndex = 19
        Me.Img.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(273, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(105, 14)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "MSG1009"
        '
        'DlgAcc
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(456, 386)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Img)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgAcc"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG1400"
        Me.Frame1.ResumeLayout(False)
        Me.Frame4.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OptUtil5 As System.Windows.Forms.RadioButton
    Friend WithEvents OptUtil4 As System.Windows.Forms.RadioButton
    Friend WithEvents OptUtil3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptUtil2 As System.Windows.Forms.RadioButton
    Friend WithEvents OptUtil1 As System.Windows.Forms.RadioButton
    Friend WithEvents OptAcc5 As System.Windows.Forms.RadioButton
    Friend WithEvents OptAcc4 As System.Windows.Forms.RadioButton
    Friend WithEvents OptAcc3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptAcc2 As System.Windows.Forms.RadioButton
    Friend WithEvents OptAcc1 As System.Windows.Forms.RadioButton
#End Region
End Class
