<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgStraight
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
	Public WithEvents CbDims As System.Windows.Forms.ComboBox
	Public WithEvents EdtFbPos As System.Windows.Forms.TextBox
	Public WithEvents EdtLength1 As System.Windows.Forms.TextBox
	Public WithEvents TxtFb As System.Windows.Forms.Label
	Public WithEvents TxtFbMax As System.Windows.Forms.Label
	Public WithEvents TxtFbMin As System.Windows.Forms.Label
	Public WithEvents TxtMax1 As System.Windows.Forms.Label
	Public WithEvents TxtMin1 As System.Windows.Forms.Label
	Public WithEvents TxtL1 As System.Windows.Forms.Label
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents BtnOption As System.Windows.Forms.CheckBox
	Public WithEvents CbProp As System.Windows.Forms.ComboBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents CbTyp As System.Windows.Forms.ComboBox
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents BtnNinv As System.Windows.Forms.CheckBox
	Public WithEvents CbJct As System.Windows.Forms.ComboBox
	Public WithEvents TxtJct As System.Windows.Forms.Label
	Public WithEvents FrmJct As System.Windows.Forms.GroupBox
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
		Me.OptStd3 = New System.Windows.Forms.RadioButton
		Me.OptStd2 = New System.Windows.Forms.RadioButton
		Me.OptStd4 = New System.Windows.Forms.RadioButton
		Me.OptStd1 = New System.Windows.Forms.RadioButton
		Me.CbDims = New System.Windows.Forms.ComboBox
		Me.EdtFbPos = New System.Windows.Forms.TextBox
		Me.EdtLength1 = New System.Windows.Forms.TextBox
		Me.TxtFb = New System.Windows.Forms.Label
		Me.TxtFbMax = New System.Windows.Forms.Label
		Me.TxtFbMin = New System.Windows.Forms.Label
		Me.TxtMax1 = New System.Windows.Forms.Label
		Me.TxtMin1 = New System.Windows.Forms.Label
		Me.TxtL1 = New System.Windows.Forms.Label
		Me.BtnOption = New System.Windows.Forms.CheckBox
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.CbProp = New System.Windows.Forms.ComboBox
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.CbTyp = New System.Windows.Forms.ComboBox
		Me.BtnNinv = New System.Windows.Forms.CheckBox
		Me.FrmJct = New System.Windows.Forms.GroupBox
		Me.CbJct = New System.Windows.Forms.ComboBox
		Me.TxtJct = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.Img = New System.Windows.Forms.PictureBox
		Me.Frame1.SuspendLayout()
		Me.Frame4.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.FrmJct.SuspendLayout()
		CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(376, 392)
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
		Me.BtnOK.Location = New System.Drawing.Point(296, 392)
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
		Me.OptUtil5.Location = New System.Drawing.Point(9, 101)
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
		Me.OptUtil4.Location = New System.Drawing.Point(9, 80)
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
		Me.OptUtil3.Location = New System.Drawing.Point(9, 59)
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
		Me.OptUtil2.Location = New System.Drawing.Point(9, 38)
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
		Me.OptUtil1.Location = New System.Drawing.Point(9, 17)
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
		Me.Frame4.Controls.Add(Me.OptStd3)
		Me.Frame4.Controls.Add(Me.OptStd2)
		Me.Frame4.Controls.Add(Me.OptStd4)
		Me.Frame4.Controls.Add(Me.OptStd1)
		Me.Frame4.Controls.Add(Me.CbDims)
		Me.Frame4.Controls.Add(Me.EdtFbPos)
		Me.Frame4.Controls.Add(Me.EdtLength1)
		Me.Frame4.Controls.Add(Me.TxtFb)
		Me.Frame4.Controls.Add(Me.TxtFbMax)
		Me.Frame4.Controls.Add(Me.TxtFbMin)
		Me.Frame4.Controls.Add(Me.TxtMax1)
		Me.Frame4.Controls.Add(Me.TxtMin1)
		Me.Frame4.Controls.Add(Me.TxtL1)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(7, 203)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(441, 182)
		Me.Frame4.TabIndex = 5
		Me.Frame4.TabStop = False
		Me.Frame4.Text = "MSG1004"
		'
		'OptStd3
		'
		Me.OptStd3.Location = New System.Drawing.Point(184, 127)
		Me.OptStd3.Name = "OptStd3"
		Me.OptStd3.Size = New System.Drawing.Size(245, 21)
		Me.OptStd3.TabIndex = 10
		Me.OptStd3.TabStop = True
		Me.OptStd3.Text = "Std3"
		Me.OptStd3.UseVisualStyleBackColor = True
		Me.OptStd3.Visible = False
		'
		'OptStd2
		'
		Me.OptStd2.Location = New System.Drawing.Point(184, 106)
		Me.OptStd2.Name = "OptStd2"
		Me.OptStd2.Size = New System.Drawing.Size(245, 21)
		Me.OptStd2.TabIndex = 9
		Me.OptStd2.TabStop = True
		Me.OptStd2.Text = "Std2"
		Me.OptStd2.UseVisualStyleBackColor = True
		Me.OptStd2.Visible = False
		'
		'OptStd4
		'
		Me.OptStd4.Location = New System.Drawing.Point(184, 148)
		Me.OptStd4.Name = "OptStd4"
		Me.OptStd4.Size = New System.Drawing.Size(245, 21)
		Me.OptStd4.TabIndex = 11
		Me.OptStd4.TabStop = True
		Me.OptStd4.Text = "Std4"
		Me.OptStd4.UseVisualStyleBackColor = True
		Me.OptStd4.Visible = False
		'
		'OptStd1
		'
		Me.OptStd1.Location = New System.Drawing.Point(184, 85)
		Me.OptStd1.Name = "OptStd1"
		Me.OptStd1.Size = New System.Drawing.Size(245, 21)
		Me.OptStd1.TabIndex = 8
		Me.OptStd1.TabStop = True
		Me.OptStd1.Text = "Std1"
		Me.OptStd1.UseVisualStyleBackColor = True
		Me.OptStd1.Visible = False
		'
		'CbDims
		'
		Me.CbDims.BackColor = System.Drawing.SystemColors.Window
		Me.CbDims.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbDims.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbDims.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbDims.Location = New System.Drawing.Point(9, 22)
		Me.CbDims.Name = "CbDims"
		Me.CbDims.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbDims.Size = New System.Drawing.Size(154, 21)
		Me.CbDims.TabIndex = 0
		'
		'EdtFbPos
		'
		Me.EdtFbPos.AcceptsReturn = True
		Me.EdtFbPos.BackColor = System.Drawing.SystemColors.Window
		Me.EdtFbPos.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtFbPos.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtFbPos.Location = New System.Drawing.Point(291, 50)
		Me.EdtFbPos.MaxLength = 4
		Me.EdtFbPos.Name = "EdtFbPos"
		Me.EdtFbPos.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtFbPos.Size = New System.Drawing.Size(62, 21)
		Me.EdtFbPos.TabIndex = 6
		Me.EdtFbPos.Visible = False
		'
		'EdtLength1
		'
		Me.EdtLength1.AcceptsReturn = True
		Me.EdtLength1.BackColor = System.Drawing.SystemColors.Window
		Me.EdtLength1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtLength1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtLength1.Location = New System.Drawing.Point(291, 22)
		Me.EdtLength1.MaxLength = 4
		Me.EdtLength1.Name = "EdtLength1"
		Me.EdtLength1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtLength1.Size = New System.Drawing.Size(62, 21)
		Me.EdtLength1.TabIndex = 3
		'
		'TxtFb
		'
		Me.TxtFb.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFb.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFb.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFb.Location = New System.Drawing.Point(59, 55)
		Me.TxtFb.Name = "TxtFb"
		Me.TxtFb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFb.Size = New System.Drawing.Size(147, 16)
		Me.TxtFb.TabIndex = 12
		Me.TxtFb.Text = "MSG1070"
		Me.TxtFb.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.TxtFb.Visible = False
		'
		'TxtFbMax
		'
		Me.TxtFbMax.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMax.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMax.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMax.Location = New System.Drawing.Point(361, 55)
		Me.TxtFbMax.Name = "TxtFbMax"
		Me.TxtFbMax.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMax.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMax.TabIndex = 7
		Me.TxtFbMax.Text = "<="
		Me.TxtFbMax.Visible = False
		'
		'TxtFbMin
		'
		Me.TxtFbMin.BackColor = System.Drawing.SystemColors.Control
		Me.TxtFbMin.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtFbMin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtFbMin.Location = New System.Drawing.Point(214, 55)
		Me.TxtFbMin.Name = "TxtFbMin"
		Me.TxtFbMin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtFbMin.Size = New System.Drawing.Size(70, 16)
		Me.TxtFbMin.TabIndex = 5
		Me.TxtFbMin.Text = "<="
		Me.TxtFbMin.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.TxtFbMin.Visible = False
		'
		'TxtMax1
		'
		Me.TxtMax1.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMax1.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMax1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMax1.Location = New System.Drawing.Point(361, 26)
		Me.TxtMax1.Name = "TxtMax1"
		Me.TxtMax1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMax1.Size = New System.Drawing.Size(70, 16)
		Me.TxtMax1.TabIndex = 4
		Me.TxtMax1.Text = "<="
		'
		'TxtMin1
		'
		Me.TxtMin1.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMin1.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMin1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMin1.Location = New System.Drawing.Point(214, 26)
		Me.TxtMin1.Name = "TxtMin1"
		Me.TxtMin1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMin1.Size = New System.Drawing.Size(70, 16)
		Me.TxtMin1.TabIndex = 2
		Me.TxtMin1.Text = "<="
		Me.TxtMin1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtL1
		'
		Me.TxtL1.BackColor = System.Drawing.SystemColors.Control
		Me.TxtL1.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtL1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtL1.Location = New System.Drawing.Point(177, 26)
		Me.TxtL1.Name = "TxtL1"
		Me.TxtL1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtL1.Size = New System.Drawing.Size(29, 16)
		Me.TxtL1.TabIndex = 1
		Me.TxtL1.Text = "L="
		Me.TxtL1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'BtnOption
		'
		Me.BtnOption.Appearance = System.Windows.Forms.Appearance.Button
		Me.BtnOption.BackColor = System.Drawing.SystemColors.Control
		Me.BtnOption.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnOption.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnOption.Location = New System.Drawing.Point(7, 392)
		Me.BtnOption.Name = "BtnOption"
		Me.BtnOption.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOption.Size = New System.Drawing.Size(96, 27)
		Me.BtnOption.TabIndex = 6
		Me.BtnOption.Text = "MSG1008"
		Me.BtnOption.UseVisualStyleBackColor = False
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
		Me.Frame3.Controls.Add(Me.CbTyp)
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
		'CbTyp
		'
		Me.CbTyp.BackColor = System.Drawing.SystemColors.Window
		Me.CbTyp.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbTyp.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbTyp.Location = New System.Drawing.Point(9, 19)
		Me.CbTyp.Name = "CbTyp"
		Me.CbTyp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbTyp.Size = New System.Drawing.Size(154, 21)
		Me.CbTyp.TabIndex = 0
		'
		'BtnNinv
		'
		Me.BtnNinv.Appearance = System.Windows.Forms.Appearance.Button
		Me.BtnNinv.BackColor = System.Drawing.SystemColors.Control
		Me.BtnNinv.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnNinv.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnNinv.Location = New System.Drawing.Point(112, 392)
		Me.BtnNinv.Name = "BtnNinv"
		Me.BtnNinv.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnNinv.Size = New System.Drawing.Size(96, 27)
		Me.BtnNinv.TabIndex = 7
		Me.BtnNinv.Text = "NINV"
		Me.BtnNinv.UseVisualStyleBackColor = False
		'
		'FrmJct
		'
		Me.FrmJct.BackColor = System.Drawing.SystemColors.Control
		Me.FrmJct.Controls.Add(Me.CbJct)
		Me.FrmJct.Controls.Add(Me.TxtJct)
		Me.FrmJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FrmJct.Location = New System.Drawing.Point(8, 432)
		Me.FrmJct.Name = "FrmJct"
		Me.FrmJct.Padding = New System.Windows.Forms.Padding(0)
		Me.FrmJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FrmJct.Size = New System.Drawing.Size(440, 49)
		Me.FrmJct.TabIndex = 29
		Me.FrmJct.TabStop = False
		Me.FrmJct.Text = "MSG700"
		Me.FrmJct.Visible = False
		'
		'CbJct
		'
		Me.CbJct.BackColor = System.Drawing.SystemColors.Window
		Me.CbJct.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbJct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbJct.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbJct.Location = New System.Drawing.Point(282, 16)
		Me.CbJct.Name = "CbJct"
		Me.CbJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbJct.Size = New System.Drawing.Size(152, 21)
		Me.CbJct.TabIndex = 30
		'
		'TxtJct
		'
		Me.TxtJct.BackColor = System.Drawing.SystemColors.Control
		Me.TxtJct.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtJct.Location = New System.Drawing.Point(18, 19)
		Me.TxtJct.Name = "TxtJct"
		Me.TxtJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtJct.Size = New System.Drawing.Size(248, 16)
		Me.TxtJct.TabIndex = 31
		Me.TxtJct.Text = "MSG701"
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
		Me.Label1.TabIndex = 8
		Me.Label1.Text = "MSG1009"
		'
		'Img
		'
		Me.Img.Cursor = System.Windows.Forms.Cursors.Default
		Me.Img.Location = New System.Drawing.Point(273, 35)
		Me.Img.Name = "Img"
		Me.Img.Size = New System.Drawing.Size(175, 105)
		Me.Img.TabIndex = 30
		Me.Img.TabStop = False
		'
		'DlgStraight
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(456, 428)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.Frame4)
		Me.Controls.Add(Me.BtnOption)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.BtnNinv)
		Me.Controls.Add(Me.FrmJct)
		Me.Controls.Add(Me.Img)
		Me.Controls.Add(Me.Label1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgStraight"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1000"
		Me.Frame1.ResumeLayout(False)
		Me.Frame4.ResumeLayout(False)
		Me.Frame4.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.FrmJct.ResumeLayout(False)
		CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents OptUtil5 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil4 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil3 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil2 As System.Windows.Forms.RadioButton
	Friend WithEvents OptUtil1 As System.Windows.Forms.RadioButton
	Friend WithEvents OptStd3 As System.Windows.Forms.RadioButton
	Friend WithEvents OptStd2 As System.Windows.Forms.RadioButton
	Friend WithEvents OptStd4 As System.Windows.Forms.RadioButton
	Friend WithEvents OptStd1 As System.Windows.Forms.RadioButton
#End Region 
End Class
