<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DlgWizard1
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
	Public WithEvents CbProp As System.Windows.Forms.ComboBox
	Public WithEvents CbUtil As System.Windows.Forms.ComboBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents CbDev As System.Windows.Forms.ComboBox
	Public WithEvents EdtNb As System.Windows.Forms.TextBox
	Public WithEvents EdtResult As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents EdtLength As System.Windows.Forms.TextBox
	Public WithEvents ScrollLength As System.Windows.Forms.VScrollBar
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents ChkSpk As System.Windows.Forms.CheckBox
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents CbJct As System.Windows.Forms.ComboBox
	Public WithEvents TxtJct As System.Windows.Forms.Label
	Public WithEvents FrmJct As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.CbProp = New System.Windows.Forms.ComboBox
		Me.CbUtil = New System.Windows.Forms.ComboBox
		Me.BtnCancel = New System.Windows.Forms.Button
		Me.BtnOK = New System.Windows.Forms.Button
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.CbDev = New System.Windows.Forms.ComboBox
		Me.EdtNb = New System.Windows.Forms.TextBox
		Me.EdtResult = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.EdtLength = New System.Windows.Forms.TextBox
		Me.ScrollLength = New System.Windows.Forms.VScrollBar
		Me.Label1 = New System.Windows.Forms.Label
		Me.Frame4 = New System.Windows.Forms.GroupBox
		Me.ChkSpk = New System.Windows.Forms.CheckBox
		Me.FrmJct = New System.Windows.Forms.GroupBox
		Me.CbJct = New System.Windows.Forms.ComboBox
		Me.TxtJct = New System.Windows.Forms.Label
		Me.BtnNinv = New System.Windows.Forms.CheckBox
		Me.Frame1.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.Frame4.SuspendLayout()
		Me.FrmJct.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.CbProp)
		Me.Frame1.Controls.Add(Me.CbUtil)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(7, 7)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(259, 84)
		Me.Frame1.TabIndex = 2
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG2001"
		'
		'CbProp
		'
		Me.CbProp.BackColor = System.Drawing.SystemColors.Window
		Me.CbProp.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbProp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbProp.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbProp.Location = New System.Drawing.Point(9, 50)
		Me.CbProp.Name = "CbProp"
		Me.CbProp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbProp.Size = New System.Drawing.Size(238, 21)
		Me.CbProp.TabIndex = 1
		'
		'CbUtil
		'
		Me.CbUtil.BackColor = System.Drawing.SystemColors.Window
		Me.CbUtil.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbUtil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbUtil.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbUtil.Location = New System.Drawing.Point(9, 22)
		Me.CbUtil.Name = "CbUtil"
		Me.CbUtil.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbUtil.Size = New System.Drawing.Size(238, 21)
		Me.CbUtil.TabIndex = 0
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(195, 280)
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
		Me.BtnOK.Location = New System.Drawing.Point(115, 280)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 0
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.CbDev)
		Me.Frame3.Controls.Add(Me.EdtNb)
		Me.Frame3.Controls.Add(Me.EdtResult)
		Me.Frame3.Controls.Add(Me.Label3)
		Me.Frame3.Controls.Add(Me.Label4)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(7, 161)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(259, 56)
		Me.Frame3.TabIndex = 4
		Me.Frame3.TabStop = False
		Me.Frame3.Text = "MSG2004"
		'
		'CbDev
		'
		Me.CbDev.BackColor = System.Drawing.SystemColors.Window
		Me.CbDev.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbDev.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbDev.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbDev.Location = New System.Drawing.Point(16, 22)
		Me.CbDev.Name = "CbDev"
		Me.CbDev.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbDev.Size = New System.Drawing.Size(63, 21)
		Me.CbDev.TabIndex = 0
		'
		'EdtNb
		'
		Me.EdtNb.AcceptsReturn = True
		Me.EdtNb.BackColor = System.Drawing.SystemColors.Window
		Me.EdtNb.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtNb.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtNb.Location = New System.Drawing.Point(93, 22)
		Me.EdtNb.MaxLength = 4
		Me.EdtNb.Name = "EdtNb"
		Me.EdtNb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtNb.Size = New System.Drawing.Size(49, 21)
		Me.EdtNb.TabIndex = 2
		'
		'EdtResult
		'
		Me.EdtResult.AcceptsReturn = True
		Me.EdtResult.BackColor = System.Drawing.SystemColors.Window
		Me.EdtResult.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtResult.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtResult.Location = New System.Drawing.Point(165, 22)
		Me.EdtResult.MaxLength = 4
		Me.EdtResult.Name = "EdtResult"
		Me.EdtResult.ReadOnly = True
		Me.EdtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtResult.Size = New System.Drawing.Size(63, 21)
		Me.EdtResult.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(79, 26)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(14, 16)
		Me.Label3.TabIndex = 1
		Me.Label3.Text = "X"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(142, 26)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(21, 16)
		Me.Label4.TabIndex = 3
		Me.Label4.Text = "="
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.EdtLength)
		Me.Frame2.Controls.Add(Me.ScrollLength)
		Me.Frame2.Controls.Add(Me.Label1)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(7, 98)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(259, 56)
		Me.Frame2.TabIndex = 3
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "MSG2002"
		'
		'EdtLength
		'
		Me.EdtLength.AcceptsReturn = True
		Me.EdtLength.BackColor = System.Drawing.SystemColors.Window
		Me.EdtLength.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtLength.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtLength.Location = New System.Drawing.Point(165, 22)
		Me.EdtLength.MaxLength = 5
		Me.EdtLength.Name = "EdtLength"
		Me.EdtLength.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtLength.Size = New System.Drawing.Size(63, 21)
		Me.EdtLength.TabIndex = 1
		'
		'ScrollLength
		'
		Me.ScrollLength.Cursor = System.Windows.Forms.Cursors.Default
		Me.ScrollLength.LargeChange = 1
		Me.ScrollLength.Location = New System.Drawing.Point(230, 21)
		Me.ScrollLength.Maximum = 1000000
		Me.ScrollLength.Name = "ScrollLength"
		Me.ScrollLength.Size = New System.Drawing.Size(14, 24)
		Me.ScrollLength.TabIndex = 2
		Me.ScrollLength.TabStop = True
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(16, 26)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(147, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "MSG2003"
		'
		'Frame4
		'
		Me.Frame4.BackColor = System.Drawing.SystemColors.Control
		Me.Frame4.Controls.Add(Me.ChkSpk)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(8, 224)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(259, 48)
		Me.Frame4.TabIndex = 5
		Me.Frame4.TabStop = False
		Me.Frame4.Text = "MSG1800"
		'
		'ChkSpk
		'
		Me.ChkSpk.BackColor = System.Drawing.SystemColors.Control
		Me.ChkSpk.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkSpk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkSpk.Location = New System.Drawing.Point(18, 16)
		Me.ChkSpk.Name = "ChkSpk"
		Me.ChkSpk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkSpk.Size = New System.Drawing.Size(228, 21)
		Me.ChkSpk.TabIndex = 0
		Me.ChkSpk.Text = "MSG1414"
		Me.ChkSpk.UseVisualStyleBackColor = False
		'
		'FrmJct
		'
		Me.FrmJct.BackColor = System.Drawing.SystemColors.Control
		Me.FrmJct.Controls.Add(Me.CbJct)
		Me.FrmJct.Controls.Add(Me.TxtJct)
		Me.FrmJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FrmJct.Location = New System.Drawing.Point(8, 320)
		Me.FrmJct.Name = "FrmJct"
		Me.FrmJct.Padding = New System.Windows.Forms.Padding(0)
		Me.FrmJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FrmJct.Size = New System.Drawing.Size(259, 48)
		Me.FrmJct.TabIndex = 6
		Me.FrmJct.TabStop = False
		Me.FrmJct.Text = "MSG0700"
		Me.FrmJct.Visible = False
		'
		'CbJct
		'
		Me.CbJct.BackColor = System.Drawing.SystemColors.Window
		Me.CbJct.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbJct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbJct.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbJct.Location = New System.Drawing.Point(93, 16)
		Me.CbJct.Name = "CbJct"
		Me.CbJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbJct.Size = New System.Drawing.Size(152, 21)
		Me.CbJct.TabIndex = 19
		'
		'TxtJct
		'
		Me.TxtJct.BackColor = System.Drawing.SystemColors.Control
		Me.TxtJct.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtJct.Location = New System.Drawing.Point(18, 19)
		Me.TxtJct.Name = "TxtJct"
		Me.TxtJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtJct.Size = New System.Drawing.Size(64, 16)
		Me.TxtJct.TabIndex = 20
		Me.TxtJct.Text = "MSG"
		Me.TxtJct.Visible = False
		'
		'BtnNinv
		'
		Me.BtnNinv.Appearance = System.Windows.Forms.Appearance.Button
		Me.BtnNinv.BackColor = System.Drawing.SystemColors.Control
		Me.BtnNinv.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnNinv.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnNinv.Location = New System.Drawing.Point(7, 280)
		Me.BtnNinv.Name = "BtnNinv"
		Me.BtnNinv.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnNinv.Size = New System.Drawing.Size(96, 27)
		Me.BtnNinv.TabIndex = 8
		Me.BtnNinv.Text = "NINV"
		Me.BtnNinv.UseVisualStyleBackColor = False
		'
		'DlgWizard1
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(275, 317)
		Me.Controls.Add(Me.BtnNinv)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame4)
		Me.Controls.Add(Me.FrmJct)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgWizard1"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG2000"
		Me.Frame1.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.Frame3.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.Frame2.PerformLayout()
		Me.Frame4.ResumeLayout(False)
		Me.FrmJct.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents BtnNinv As System.Windows.Forms.CheckBox
#End Region 
End Class
