<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgAlim
	Inherits System.Windows.Forms.Form

	'Form remplace la méthode Dispose pour nettoyer la liste des composants.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Requise par le Concepteur Windows Form
	Private components As System.ComponentModel.IContainer

	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents OptUtil8 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil7 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil6 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil5 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil4 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil3 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil2 As System.Windows.Forms.RadioButton
	Public WithEvents OptUtil1 As System.Windows.Forms.RadioButton
	Public WithEvents OptStd1 As System.Windows.Forms.RadioButton
	Public WithEvents CbDims As System.Windows.Forms.ComboBox
	Public WithEvents EdtLength1 As System.Windows.Forms.TextBox
	Public WithEvents EdtLength2 As System.Windows.Forms.TextBox
	Public WithEvents EdtLength3 As System.Windows.Forms.TextBox
	Public WithEvents TxtMax1 As System.Windows.Forms.Label
	Public WithEvents TxtMin1 As System.Windows.Forms.Label
	Public WithEvents TxtL1 As System.Windows.Forms.Label
	Public WithEvents TxtMax2 As System.Windows.Forms.Label
	Public WithEvents TxtMin2 As System.Windows.Forms.Label
	Public WithEvents TxtL2 As System.Windows.Forms.Label
	Public WithEvents TxtMax3 As System.Windows.Forms.Label
	Public WithEvents TxtMin3 As System.Windows.Forms.Label
	Public WithEvents TxtL3 As System.Windows.Forms.Label
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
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
	'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
	'Elle peut être modifiée à l'aide du Concepteur Windows Form.
	'Ne la modifiez pas à l'aide de l'éditeur de code.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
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
		Me.OptStd1 = New System.Windows.Forms.RadioButton
		Me.CbDims = New System.Windows.Forms.ComboBox
		Me.EdtLength1 = New System.Windows.Forms.TextBox
		Me.EdtLength2 = New System.Windows.Forms.TextBox
		Me.EdtLength3 = New System.Windows.Forms.TextBox
		Me.TxtMax1 = New System.Windows.Forms.Label
		Me.TxtMin1 = New System.Windows.Forms.Label
		Me.TxtL1 = New System.Windows.Forms.Label
		Me.TxtMax2 = New System.Windows.Forms.Label
		Me.TxtMin2 = New System.Windows.Forms.Label
		Me.TxtL2 = New System.Windows.Forms.Label
		Me.TxtMax3 = New System.Windows.Forms.Label
		Me.TxtMin3 = New System.Windows.Forms.Label
		Me.TxtL3 = New System.Windows.Forms.Label
		Me.Frame4 = New System.Windows.Forms.GroupBox
		Me.CbProp = New System.Windows.Forms.ComboBox
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.CbTyp = New System.Windows.Forms.ComboBox
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.BtnNinv = New System.Windows.Forms.CheckBox
		Me.CbJct = New System.Windows.Forms.ComboBox
		Me.TxtJct = New System.Windows.Forms.Label
		Me.FrmJct = New System.Windows.Forms.GroupBox
		Me.Img = New System.Windows.Forms.PictureBox
		Me.Label1 = New System.Windows.Forms.Label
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
		Me.BtnCancel.Location = New System.Drawing.Point(376, 375)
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
		Me.BtnOK.Location = New System.Drawing.Point(296, 375)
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
		Me.Frame1.Size = New System.Drawing.Size(259, 194)
		Me.Frame1.TabIndex = 2
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG1001"
		'
		'OptUtil8
		'
		Me.OptUtil8.Location = New System.Drawing.Point(9, 164)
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
		Me.OptUtil7.Location = New System.Drawing.Point(9, 143)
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
		Me.OptUtil6.Location = New System.Drawing.Point(9, 122)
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
		Me.Frame4.Controls.Add(Me.OptStd1)
		Me.Frame4.Controls.Add(Me.CbDims)
		Me.Frame4.Controls.Add(Me.EdtLength1)
		Me.Frame4.Controls.Add(Me.EdtLength2)
		Me.Frame4.Controls.Add(Me.EdtLength3)
		Me.Frame4.Controls.Add(Me.TxtMax1)
		Me.Frame4.Controls.Add(Me.TxtMin1)
		Me.Frame4.Controls.Add(Me.TxtL1)
		Me.Frame4.Controls.Add(Me.TxtMax2)
		Me.Frame4.Controls.Add(Me.TxtMin2)
		Me.Frame4.Controls.Add(Me.TxtL2)
		Me.Frame4.Controls.Add(Me.TxtMax3)
		Me.Frame4.Controls.Add(Me.TxtMin3)
		Me.Frame4.Controls.Add(Me.TxtL3)
		Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame4.Location = New System.Drawing.Point(7, 264)
		Me.Frame4.Name = "Frame4"
		Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame4.Size = New System.Drawing.Size(441, 104)
		Me.Frame4.TabIndex = 5
		Me.Frame4.TabStop = False
		Me.Frame4.Text = "MSG1004"
		'
		'OptStd1
		'
		Me.OptStd1.Location = New System.Drawing.Point(184, 22)
		Me.OptStd1.Name = "OptStd1"
		Me.OptStd1.Size = New System.Drawing.Size(245, 21)
		Me.OptStd1.TabIndex = 13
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
		'EdtLength2
		'
		Me.EdtLength2.AcceptsReturn = True
		Me.EdtLength2.BackColor = System.Drawing.SystemColors.Window
		Me.EdtLength2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtLength2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtLength2.Location = New System.Drawing.Point(291, 46)
		Me.EdtLength2.MaxLength = 4
		Me.EdtLength2.Name = "EdtLength2"
		Me.EdtLength2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtLength2.Size = New System.Drawing.Size(62, 21)
		Me.EdtLength2.TabIndex = 7
		'
		'EdtLength3
		'
		Me.EdtLength3.AcceptsReturn = True
		Me.EdtLength3.BackColor = System.Drawing.SystemColors.Window
		Me.EdtLength3.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtLength3.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtLength3.Location = New System.Drawing.Point(291, 70)
		Me.EdtLength3.MaxLength = 4
		Me.EdtLength3.Name = "EdtLength3"
		Me.EdtLength3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtLength3.Size = New System.Drawing.Size(62, 21)
		Me.EdtLength3.TabIndex = 11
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
		Me.TxtL1.Text = "L1="
		Me.TxtL1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtMax2
		'
		Me.TxtMax2.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMax2.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMax2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMax2.Location = New System.Drawing.Point(361, 50)
		Me.TxtMax2.Name = "TxtMax2"
		Me.TxtMax2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMax2.Size = New System.Drawing.Size(70, 16)
		Me.TxtMax2.TabIndex = 8
		Me.TxtMax2.Text = "<="
		'
		'TxtMin2
		'
		Me.TxtMin2.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMin2.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMin2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMin2.Location = New System.Drawing.Point(214, 50)
		Me.TxtMin2.Name = "TxtMin2"
		Me.TxtMin2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMin2.Size = New System.Drawing.Size(70, 16)
		Me.TxtMin2.TabIndex = 6
		Me.TxtMin2.Text = "<="
		Me.TxtMin2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtL2
		'
		Me.TxtL2.BackColor = System.Drawing.SystemColors.Control
		Me.TxtL2.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtL2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtL2.Location = New System.Drawing.Point(177, 50)
		Me.TxtL2.Name = "TxtL2"
		Me.TxtL2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtL2.Size = New System.Drawing.Size(29, 16)
		Me.TxtL2.TabIndex = 5
		Me.TxtL2.Text = "L2="
		Me.TxtL2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtMax3
		'
		Me.TxtMax3.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMax3.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMax3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMax3.Location = New System.Drawing.Point(361, 74)
		Me.TxtMax3.Name = "TxtMax3"
		Me.TxtMax3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMax3.Size = New System.Drawing.Size(70, 16)
		Me.TxtMax3.TabIndex = 12
		Me.TxtMax3.Text = "<="
		'
		'TxtMin3
		'
		Me.TxtMin3.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMin3.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMin3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMin3.Location = New System.Drawing.Point(214, 74)
		Me.TxtMin3.Name = "TxtMin3"
		Me.TxtMin3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMin3.Size = New System.Drawing.Size(70, 16)
		Me.TxtMin3.TabIndex = 10
		Me.TxtMin3.Text = "<="
		Me.TxtMin3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtL3
		'
		Me.TxtL3.BackColor = System.Drawing.SystemColors.Control
		Me.TxtL3.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtL3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtL3.Location = New System.Drawing.Point(177, 74)
		Me.TxtL3.Name = "TxtL3"
		Me.TxtL3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtL3.Size = New System.Drawing.Size(29, 16)
		Me.TxtL3.TabIndex = 9
		Me.TxtL3.Text = "L3="
		Me.TxtL3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.CbProp)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(7, 208)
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
		Me.Frame3.Location = New System.Drawing.Point(273, 208)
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
		Me.BtnNinv.Location = New System.Drawing.Point(7, 375)
		Me.BtnNinv.Name = "BtnNinv"
		Me.BtnNinv.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnNinv.Size = New System.Drawing.Size(96, 27)
		Me.BtnNinv.TabIndex = 6
		Me.BtnNinv.Text = "NINV"
		Me.BtnNinv.UseVisualStyleBackColor = False
		'
		'FrmJct
		'
		Me.FrmJct.BackColor = System.Drawing.SystemColors.Control
		Me.FrmJct.Controls.Add(Me.CbJct)
		Me.FrmJct.Controls.Add(Me.TxtJct)
		Me.FrmJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FrmJct.Location = New System.Drawing.Point(8, 415)
		Me.FrmJct.Name = "FrmJct"
		Me.FrmJct.Padding = New System.Windows.Forms.Padding(0)
		Me.FrmJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FrmJct.Size = New System.Drawing.Size(440, 49)
		Me.FrmJct.TabIndex = 7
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
		Me.CbJct.TabIndex = 1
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
		Me.TxtJct.TabIndex = 0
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
		Me.Img.TabIndex = 9
		Me.Img.TabStop = False
		'
		'DlgAlim
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(456, 409)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.Frame4)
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
		Me.Name = "DlgAlim"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1200"
		Me.Frame1.ResumeLayout(False)
		Me.Frame4.ResumeLayout(False)
		Me.Frame4.PerformLayout()
		Me.Frame2.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.FrmJct.ResumeLayout(False)
		CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
End Class
