<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgOptions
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
	Public WithEvents EdtAng As System.Windows.Forms.TextBox
	Public WithEvents TxtAngMin As System.Windows.Forms.Label
	Public WithEvents TxtAngMax As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents ChkFb1 As System.Windows.Forms.CheckBox
	Public WithEvents EdtFb1 As System.Windows.Forms.TextBox
	Public WithEvents TxtFbMin1 As System.Windows.Forms.Label
	Public WithEvents TxtFbMax1 As System.Windows.Forms.Label
	Public WithEvents ChkFb2 As System.Windows.Forms.CheckBox
	Public WithEvents EdtFb2 As System.Windows.Forms.TextBox
	Public WithEvents TxtFbMin2 As System.Windows.Forms.Label
	Public WithEvents TxtFbMax2 As System.Windows.Forms.Label
	Public WithEvents ChkFb3 As System.Windows.Forms.CheckBox
	Public WithEvents EdtFb3 As System.Windows.Forms.TextBox
	Public WithEvents TxtFbMin3 As System.Windows.Forms.Label
	Public WithEvents TxtFbMax3 As System.Windows.Forms.Label
	Public WithEvents ChkLink As System.Windows.Forms.CheckBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.BtnCancel = New System.Windows.Forms.Button
		Me.BtnOK = New System.Windows.Forms.Button
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.EdtAng = New System.Windows.Forms.TextBox
		Me.TxtAngMin = New System.Windows.Forms.Label
		Me.TxtAngMax = New System.Windows.Forms.Label
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.ChkFb1 = New System.Windows.Forms.CheckBox
		Me.EdtFb1 = New System.Windows.Forms.TextBox
		Me.TxtFbMin1 = New System.Windows.Forms.Label
		Me.TxtFbMax1 = New System.Windows.Forms.Label
		Me.ChkFb2 = New System.Windows.Forms.CheckBox
		Me.EdtFb2 = New System.Windows.Forms.TextBox
		Me.TxtFbMin2 = New System.Windows.Forms.Label
		Me.TxtFbMax2 = New System.Windows.Forms.Label
		Me.ChkFb3 = New System.Windows.Forms.CheckBox
		Me.EdtFb3 = New System.Windows.Forms.TextBox
		Me.TxtFbMin3 = New System.Windows.Forms.Label
		Me.TxtFbMax3 = New System.Windows.Forms.Label
		Me.ChkLink = New System.Windows.Forms.CheckBox
		Me.Frame1.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.SuspendLayout()
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(217, 200)
		Me.BtnCancel.Name = "BtnCancel"
		Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
		Me.BtnCancel.TabIndex = 4
		Me.BtnCancel.Text = "MSG201"
		Me.BtnCancel.UseVisualStyleBackColor = False
		'
		'BtnOK
		'
		Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
		Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnOK.Location = New System.Drawing.Point(137, 200)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 3
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.EdtAng)
		Me.Frame1.Controls.Add(Me.TxtAngMin)
		Me.Frame1.Controls.Add(Me.TxtAngMax)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(7, 7)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(282, 49)
		Me.Frame1.TabIndex = 0
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG1811"
		'
		'EdtAng
		'
		Me.EdtAng.AcceptsReturn = True
		Me.EdtAng.BackColor = System.Drawing.SystemColors.Window
		Me.EdtAng.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtAng.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtAng.Location = New System.Drawing.Point(138, 18)
		Me.EdtAng.MaxLength = 3
		Me.EdtAng.Name = "EdtAng"
		Me.EdtAng.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtAng.Size = New System.Drawing.Size(62, 21)
		Me.EdtAng.TabIndex = 1
		'
		'TxtAngMin
		'
		Me.TxtAngMin.BackColor = System.Drawing.SystemColors.Control
		Me.TxtAngMin.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtAngMin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtAngMin.Location = New System.Drawing.Point(60, 22)
		Me.TxtAngMin.Name = "TxtAngMin"
		Me.TxtAngMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtAngMin.Size = New System.Drawing.Size(70, 16)
		Me.TxtAngMin.TabIndex = 0
		Me.TxtAngMin.Text = "<="
		Me.TxtAngMin.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtAngMax
		'
		Me.TxtAngMax.BackColor = System.Drawing.SystemColors.Control
		Me.TxtAngMax.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtAngMax.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtAngMax.Location = New System.Drawing.Point(208, 22)
		Me.TxtAngMax.Name = "TxtAngMax"
		Me.TxtAngMax.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtAngMax.Size = New System.Drawing.Size(70, 16)
		Me.TxtAngMax.TabIndex = 2
		Me.TxtAngMax.Text = "<="
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.ChkFb1)
		Me.Frame2.Controls.Add(Me.TxtFbMin1)
		Me.Frame2.Controls.Add(Me.EdtFb1)
		Me.Frame2.Controls.Add(Me.TxtFbMax1)
		Me.Frame2.Controls.Add(Me.ChkFb2)
		Me.Frame2.Controls.Add(Me.TxtFbMin2)
		Me.Frame2.Controls.Add(Me.EdtFb2)
		Me.Frame2.Controls.Add(Me.TxtFbMax2)
		Me.Frame2.Controls.Add(Me.ChkFb3)
		Me.Frame2.Controls.Add(Me.TxtFbMin3)
		Me.Frame2.Controls.Add(Me.EdtFb3)
		Me.Frame2.Controls.Add(Me.TxtFbMax3)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(7, 62)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(282, 103)
		Me.Frame2.TabIndex = 1
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "MSG1070"
		'
		'ChkFb1
		'
		Me.ChkFb1.Location = New System.Drawing.Point(9, 19)
		Me.ChkFb1.Name = "ChkFb1"
		Me.ChkFb1.Size = New System.Drawing.Size(50, 21)
		Me.ChkFb1.TabIndex = 0
		Me.ChkFb1.Text = "L1"
		Me.ChkFb1.UseVisualStyleBackColor = True
		'
		'TxtFbMin1
		'
		Me.TxtFbMin1.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMin1.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMin1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMin1.Location = New System.Drawing.Point(60, 23)
		Me.TxtFbMin1.Name = "TxtFbMin1"
		Me.TxtFbMin1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMin1.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMin1.TabIndex = 1
		Me.TxtFbMin1.Text = "<="
		Me.TxtFbMin1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'EdtFb1
		'
		Me.EdtFb1.AcceptsReturn = True
		Me.EdtFb1.BackColor = System.Drawing.SystemColors.Window
		Me.EdtFb1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtFb1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtFb1.Location = New System.Drawing.Point(138, 19)
		Me.EdtFb1.MaxLength = 4
		Me.EdtFb1.Name = "EdtFb1"
		Me.EdtFb1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtFb1.Size = New System.Drawing.Size(62, 21)
		Me.EdtFb1.TabIndex = 2
		'
		'TxtFbMax1
		'
		Me.TxtFbMax1.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMax1.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMax1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMax1.Location = New System.Drawing.Point(208, 23)
		Me.TxtFbMax1.Name = "TxtFbMax1"
		Me.TxtFbMax1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMax1.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMax1.TabIndex = 3
		Me.TxtFbMax1.Text = "<="
		'
		'ChkFb2
		'
		Me.ChkFb2.Location = New System.Drawing.Point(9, 46)
		Me.ChkFb2.Name = "ChkFb2"
		Me.ChkFb2.Size = New System.Drawing.Size(50, 21)
		Me.ChkFb2.TabIndex = 4
		Me.ChkFb2.Text = "L2"
		Me.ChkFb2.UseVisualStyleBackColor = True
		'
		'TxtFbMin2
		'
		Me.TxtFbMin2.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMin2.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMin2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMin2.Location = New System.Drawing.Point(60, 50)
		Me.TxtFbMin2.Name = "TxtFbMin2"
		Me.TxtFbMin2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMin2.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMin2.TabIndex = 5
		Me.TxtFbMin2.Text = "<="
		Me.TxtFbMin2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'EdtFb2
		'
		Me.EdtFb2.AcceptsReturn = True
		Me.EdtFb2.BackColor = System.Drawing.SystemColors.Window
		Me.EdtFb2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtFb2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtFb2.Location = New System.Drawing.Point(138, 46)
		Me.EdtFb2.MaxLength = 4
		Me.EdtFb2.Name = "EdtFb2"
		Me.EdtFb2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtFb2.Size = New System.Drawing.Size(62, 21)
		Me.EdtFb2.TabIndex = 6
		'
		'TxtFbMax2
		'
		Me.TxtFbMax2.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMax2.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMax2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMax2.Location = New System.Drawing.Point(208, 50)
		Me.TxtFbMax2.Name = "TxtFbMax2"
		Me.TxtFbMax2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMax2.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMax2.TabIndex = 7
		Me.TxtFbMax2.Text = "<="
		'
		'ChkFb3
		'
		Me.ChkFb3.Location = New System.Drawing.Point(9, 73)
		Me.ChkFb3.Name = "ChkFb3"
		Me.ChkFb3.Size = New System.Drawing.Size(50, 21)
		Me.ChkFb3.TabIndex = 8
		Me.ChkFb3.Text = "L3"
		Me.ChkFb3.UseVisualStyleBackColor = True
		'
		'TxtFbMin3
		'
		Me.TxtFbMin3.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMin3.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMin3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMin3.Location = New System.Drawing.Point(60, 77)
		Me.TxtFbMin3.Name = "TxtFbMin3"
		Me.TxtFbMin3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMin3.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMin3.TabIndex = 9
		Me.TxtFbMin3.Text = "<="
		Me.TxtFbMin3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'EdtFb3
		'
		Me.EdtFb3.AcceptsReturn = True
		Me.EdtFb3.BackColor = System.Drawing.SystemColors.Window
		Me.EdtFb3.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtFb3.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtFb3.Location = New System.Drawing.Point(138, 73)
		Me.EdtFb3.MaxLength = 4
		Me.EdtFb3.Name = "EdtFb3"
		Me.EdtFb3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtFb3.Size = New System.Drawing.Size(62, 21)
		Me.EdtFb3.TabIndex = 10
		'
		'TxtFbMax3
		'
		Me.TxtFbMax3.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMax3.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMax3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMax3.Location = New System.Drawing.Point(208, 77)
		Me.TxtFbMax3.Name = "TxtFbMax3"
		Me.TxtFbMax3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMax3.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMax3.TabIndex = 11
		Me.TxtFbMax3.Text = "<="
		'
		'ChkLink
		'
		Me.ChkLink.Location = New System.Drawing.Point(16, 171)
		Me.ChkLink.Name = "ChkLink"
		Me.ChkLink.Size = New System.Drawing.Size(273, 21)
		Me.ChkLink.TabIndex = 2
		Me.ChkLink.Text = "MSG1812"
		Me.ChkLink.UseVisualStyleBackColor = True
		'
		'DlgOptions
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(296, 234)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.ChkLink)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgOptions"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1800"
		Me.Frame1.ResumeLayout(False)
		Me.Frame1.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.Frame2.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
