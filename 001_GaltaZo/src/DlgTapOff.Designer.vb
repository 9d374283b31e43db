<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgTapOff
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
	Public WithEvents TxtRisk As System.Windows.Forms.Label
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents CbProp As System.Windows.Forms.ComboBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents CbTyp As System.Windows.Forms.ComboBox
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
		Me.OptUtil8 = New System.Windows.Forms.RadioButton
		Me.OptUtil7 = New System.Windows.Forms.RadioButton
		Me.OptUtil6 = New System.Windows.Forms.RadioButton
		Me.OptUtil5 = New System.Windows.Forms.RadioButton
		Me.OptUtil4 = New System.Windows.Forms.RadioButton
		Me.OptUtil3 = New System.Windows.Forms.RadioButton
		Me.OptUtil2 = New System.Windows.Forms.RadioButton
		Me.OptUtil1 = New System.Windows.Forms.RadioButton
		Me.Frame4 = New System.Windows.Forms.GroupBox
		Me.OptTapOff7 = New System.Windows.Forms.RadioButton
		Me.OptTapOff6 = New System.Windows.Forms.RadioButton
		Me.OptTapOff5 = New System.Windows.Forms.RadioButton
		Me.OptTapOff4 = New System.Windows.Forms.RadioButton
		Me.OptTapOff3 = New System.Windows.Forms.RadioButton
		Me.OptTapOff2 = New System.Windows.Forms.RadioButton
		Me.OptTapOff8 = New System.Windows.Forms.RadioButton
		Me.OptTapOff1 = New System.Windows.Forms.RadioButton
		Me.TxtRisk = New System.Windows.Forms.Label
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.CbProp = New System.Windows.Forms.ComboBox
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.CbTyp = New System.Windows.Forms.ComboBox
		Me.Img = New System.Windows.Forms.PictureBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.Frame1.SuspendLayout()
		Me.Frame4.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.Frame3.SuspendLayout()
		CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(400, 393)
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
		Me.BtnOK.Location = New System.Drawing.Point(320, 393)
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
		Me.Frame1.Controls.Add(Me.OptUtil8)
		Me.Frame1.Controls.Add(Me.OptUtil7)
		Me.Frame1.Controls.Add(Me.OptUtil6)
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
		Me.Frame1.Size = New System.Drawing.Size(281, 195)
		Me.Frame1.TabIndex = 2
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG1001"
		'
		'OptUtil8
		'
		Me.OptUtil8.Location = New System.Drawing.Point(9, 169)
		Me.OptUtil8.Name = "OptUtil8"
		Me.OptUtil8.Size = New System.Drawing.Size(234, 21)
		Me.OptUtil8.TabIndex = 7
		Me.OptUtil8.TabStop = True
		Me.OptUtil8.Text = "Util8"
		Me.OptUtil8.UseVisualStyleBackColor = True
		Me.OptUtil8.Visible = False
		'
		'OptUtil7
		'
		Me.OptUtil7.Location = New System.Drawing.Point(9, 148)
		Me.OptUtil7.Name = "OptUtil7"
		Me.OptUtil7.Size = New System.Drawing.Size(234, 21)
		Me.OptUtil7.TabIndex = 6
		Me.OptUtil7.TabStop = True
		Me.OptUtil7.Text = "Util7"
		Me.OptUtil7.UseVisualStyleBackColor = True
		Me.OptUtil7.Visible = False
		'
		'OptUtil6
		'
		Me.OptUtil6.Location = New System.Drawing.Point(9, 127)
		Me.OptUtil6.Name = "OptUtil6"
		Me.OptUtil6.Size = New System.Drawing.Size(234, 21)
		Me.OptUtil6.TabIndex = 5
		Me.OptUtil6.TabStop = True
		Me.OptUtil6.Text = "Util6"
		Me.OptUtil6.UseVisualStyleBackColor = True
		Me.OptUtil6.Visible = False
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
		Me.Frame4.Controls.Add(Me.OptTapOff7)
		Me.Frame4.Controls.Add(Me.OptTapOff6)
		Me.Frame4.Controls.Add(Me.OptTapOff5)
		Me.Frame4.Controls.Add(Me.OptTapOff4)
		Me.Frame4.Controls.Add(Me.OptTapOff3)
		Me.Frame4.Controls.Add(Me.OptTapOff2)
		Me.Frame4.Controls.Add(Me.OptTapOff8)
		Me.Frame4.Controls.Add(Me.OptTapOff1)
		Me.Frame4.Controls.Add(Me.TxtRisk)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(8, 267)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(464, 119)
		Me.Frame4.TabIndex = 5
		Me.Frame4.TabStop = False
		Me.Frame4.Text = "MSG1304"
		'
		'OptTapOff7
		'
		Me.OptTapOff7.Location = New System.Drawing.Point(226, 64)
		Me.OptTapOff7.Name = "OptTapOff7"
		Me.OptTapOff7.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff7.TabIndex = 6
		Me.OptTapOff7.TabStop = True
		Me.OptTapOff7.Text = "TapOff7"
		Me.OptTapOff7.UseVisualStyleBackColor = True
		Me.OptTapOff7.Visible = False
		'
		'OptTapOff6
		'
		Me.OptTapOff6.Location = New System.Drawing.Point(226, 43)
		Me.OptTapOff6.Name = "OptTapOff6"
		Me.OptTapOff6.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff6.TabIndex = 5
		Me.OptTapOff6.TabStop = True
		Me.OptTapOff6.Text = "TapOff6"
		Me.OptTapOff6.UseVisualStyleBackColor = True
		Me.OptTapOff6.Visible = False
		'
		'OptTapOff5
		'
		Me.OptTapOff5.Location = New System.Drawing.Point(226, 22)
		Me.OptTapOff5.Name = "OptTapOff5"
		Me.OptTapOff5.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff5.TabIndex = 4
		Me.OptTapOff5.TabStop = True
		Me.OptTapOff5.Text = "TapOff5"
		Me.OptTapOff5.UseVisualStyleBackColor = True
		Me.OptTapOff5.Visible = False
		'
		'OptTapOff4
		'
		Me.OptTapOff4.Location = New System.Drawing.Point(9, 85)
		Me.OptTapOff4.Name = "OptTapOff4"
		Me.OptTapOff4.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff4.TabIndex = 3
		Me.OptTapOff4.TabStop = True
		Me.OptTapOff4.Text = "TapOff4"
		Me.OptTapOff4.UseVisualStyleBackColor = True
		Me.OptTapOff4.Visible = False
		'
		'OptTapOff3
		'
		Me.OptTapOff3.Location = New System.Drawing.Point(8, 64)
		Me.OptTapOff3.Name = "OptTapOff3"
		Me.OptTapOff3.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff3.TabIndex = 2
		Me.OptTapOff3.TabStop = True
		Me.OptTapOff3.Text = "TapOff3"
		Me.OptTapOff3.UseVisualStyleBackColor = True
		Me.OptTapOff3.Visible = False
		'
		'OptTapOff2
		'
		Me.OptTapOff2.Location = New System.Drawing.Point(8, 43)
		Me.OptTapOff2.Name = "OptTapOff2"
		Me.OptTapOff2.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff2.TabIndex = 1
		Me.OptTapOff2.TabStop = True
		Me.OptTapOff2.Text = "TapOff2"
		Me.OptTapOff2.UseVisualStyleBackColor = True
		Me.OptTapOff2.Visible = False
		'
		'OptTapOff8
		'
		Me.OptTapOff8.Location = New System.Drawing.Point(226, 85)
		Me.OptTapOff8.Name = "OptTapOff8"
		Me.OptTapOff8.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff8.TabIndex = 7
		Me.OptTapOff8.TabStop = True
		Me.OptTapOff8.Text = "TapOff8"
		Me.OptTapOff8.UseVisualStyleBackColor = True
		Me.OptTapOff8.Visible = False
		'
		'OptTapOff1
		'
		Me.OptTapOff1.Location = New System.Drawing.Point(9, 22)
		Me.OptTapOff1.Name = "OptTapOff1"
		Me.OptTapOff1.Size = New System.Drawing.Size(207, 21)
		Me.OptTapOff1.TabIndex = 0
		Me.OptTapOff1.TabStop = True
		Me.OptTapOff1.Text = "TapOff1"
		Me.OptTapOff1.UseVisualStyleBackColor = True
		Me.OptTapOff1.Visible = False
		'
		'TxtRisk
		'
		Me.TxtRisk.BackColor = System.Drawing.SystemColors.Control
		Me.TxtRisk.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtRisk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtRisk.Location = New System.Drawing.Point(10, 88)
		Me.TxtRisk.Name = "TxtRisk"
		Me.TxtRisk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtRisk.Size = New System.Drawing.Size(448, 40)
		Me.TxtRisk.TabIndex = 8
		Me.TxtRisk.Text = "MSG1342"
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.CbProp)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(8, 211)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(280, 49)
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
		Me.CbProp.Location = New System.Drawing.Point(5, 19)
		Me.CbProp.Name = "CbProp"
		Me.CbProp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbProp.Size = New System.Drawing.Size(270, 21)
		Me.CbProp.TabIndex = 0
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.CbTyp)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(296, 211)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(176, 49)
		Me.Frame3.TabIndex = 4
		Me.Frame3.TabStop = False
		Me.Frame3.Text = "MSG1303"
		'
		'CbTyp
		'
		Me.CbTyp.BackColor = System.Drawing.SystemColors.Window
		Me.CbTyp.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbTyp.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbTyp.Location = New System.Drawing.Point(4, 19)
		Me.CbTyp.Name = "CbTyp"
		Me.CbTyp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbTyp.Size = New System.Drawing.Size(170, 21)
		Me.CbTyp.TabIndex = 0
		'
		'Img
		'
		Me.Img.Cursor = System.Windows.Forms.Cursors.Default
		Me.Img.Location = New System.Drawing.Point(296, 52)
		Me.Img.Name = "Img"
		Me.Img.Size = New System.Drawing.Size(176, 105)
		Me.Img.TabIndex = 24
		Me.Img.TabStop = False
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(296, 14)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(105, 14)
		Me.Label1.TabIndex = 6
		Me.Label1.Text = "MSG1009"
		'
		'DlgTapOff
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(480, 427)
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
		Me.Name = "DlgTapOff"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1300"
		Me.Frame1.ResumeLayout(False)
		Me.Frame4.ResumeLayout(False)
		Me.Frame2.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents OptUtil7 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil6 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil5 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil4 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil3 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil2 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil1 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil8 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff7 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff6 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff5 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff4 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff3 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff2 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff8 As System.Windows.Forms.RadioButton
	Friend WithEvents OptTapOff1 As System.Windows.Forms.RadioButton
#End Region
End Class
