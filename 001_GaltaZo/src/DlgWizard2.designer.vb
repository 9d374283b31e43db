<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgWizard2
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents BtnAdd As System.Windows.Forms.Button
	Public WithEvents BtnDel As System.Windows.Forms.Button
	Friend WithEvents listFloor As System.Windows.Forms.ListView
	Friend WithEvents hFloor As System.Windows.Forms.ColumnHeader
	Friend WithEvents hHeight As System.Windows.Forms.ColumnHeader
	Friend WithEvents hX1 As System.Windows.Forms.ColumnHeader
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents EdtH As System.Windows.Forms.TextBox
	Public WithEvents EdtP As System.Windows.Forms.TextBox
	Public WithEvents Chk2P As System.Windows.Forms.CheckBox
	Public WithEvents TxtMaxH As System.Windows.Forms.Label
	Public WithEvents TxtMinH As System.Windows.Forms.Label
	Public WithEvents TxtH As System.Windows.Forms.Label
	Public WithEvents TxtMaxP As System.Windows.Forms.Label
	Public WithEvents TxtMinP As System.Windows.Forms.Label
	Public WithEvents TxtP As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents Chk2PG As System.Windows.Forms.CheckBox
	Public WithEvents ChkSpring As System.Windows.Forms.CheckBox
	Public WithEvents ChkCantilever As System.Windows.Forms.CheckBox
	Public WithEvents ChkSpk As System.Windows.Forms.CheckBox
	Friend WithEvents Opt2 As System.Windows.Forms.RadioButton
	Friend WithEvents Opt1 As System.Windows.Forms.RadioButton
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents BtnNinv As System.Windows.Forms.CheckBox
	Public WithEvents FrmJct As System.Windows.Forms.GroupBox
	Public WithEvents CbJct As System.Windows.Forms.ComboBox
	Public WithEvents TxtJct As System.Windows.Forms.Label
	Public WithEvents ChkFeeder As System.Windows.Forms.CheckBox
	Friend WithEvents hX2 As System.Windows.Forms.ColumnHeader
	Public WithEvents ChkPLUG1 As System.Windows.Forms.CheckBox

	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.Frame1 = New System.Windows.Forms.GroupBox()
		Me.listFloor = New System.Windows.Forms.ListView()
		Me.hFloor = New System.Windows.Forms.ColumnHeader()
		Me.hHeight = New System.Windows.Forms.ColumnHeader()
		Me.hX1 = New System.Windows.Forms.ColumnHeader()
		Me.hX2 = New System.Windows.Forms.ColumnHeader()
		Me.BtnAdd = New System.Windows.Forms.Button()
		Me.BtnDel = New System.Windows.Forms.Button()
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.EdtH = New System.Windows.Forms.TextBox()
		Me.EdtP = New System.Windows.Forms.TextBox()
		Me.Chk2P = New System.Windows.Forms.CheckBox()
		Me.TxtMaxH = New System.Windows.Forms.Label()
		Me.TxtMinH = New System.Windows.Forms.Label()
		Me.TxtH = New System.Windows.Forms.Label()
		Me.TxtMaxP = New System.Windows.Forms.Label()
		Me.TxtMinP = New System.Windows.Forms.Label()
		Me.TxtP = New System.Windows.Forms.Label()
		Me.Frame3 = New System.Windows.Forms.GroupBox()
		Me.ChkPLUG1 = New System.Windows.Forms.CheckBox()
		Me.ChkFeeder = New System.Windows.Forms.CheckBox()
		Me.Opt2 = New System.Windows.Forms.RadioButton()
		Me.Opt1 = New System.Windows.Forms.RadioButton()
		Me.Chk2PG = New System.Windows.Forms.CheckBox()
		Me.ChkSpring = New System.Windows.Forms.CheckBox()
		Me.ChkCantilever = New System.Windows.Forms.CheckBox()
		Me.ChkSpk = New System.Windows.Forms.CheckBox()
		Me.BtnCancel = New System.Windows.Forms.Button()
		Me.BtnOK = New System.Windows.Forms.Button()
		Me.BtnNinv = New System.Windows.Forms.CheckBox()
		Me.FrmJct = New System.Windows.Forms.GroupBox()
		Me.CbJct = New System.Windows.Forms.ComboBox()
		Me.TxtJct = New System.Windows.Forms.Label()
		Me.Frame1.SuspendLayout()
		Me.Frame2.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.FrmJct.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.listFloor)
		Me.Frame1.Controls.Add(Me.BtnAdd)
		Me.Frame1.Controls.Add(Me.BtnDel)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(8, 8)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(184, 272)
		Me.Frame1.TabIndex = 4
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG2110"
		'
		'listFloor
		'
		Me.listFloor.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hFloor, Me.hHeight, Me.hX1, Me.hX2})
		Me.listFloor.FullRowSelect = True
		Me.listFloor.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
		Me.listFloor.HideSelection = False
		Me.listFloor.Location = New System.Drawing.Point(10, 19)
		Me.listFloor.MultiSelect = False
		Me.listFloor.Name = "listFloor"
		Me.listFloor.Size = New System.Drawing.Size(162, 212)
		Me.listFloor.TabIndex = 2
		Me.listFloor.UseCompatibleStateImageBehavior = False
		Me.listFloor.View = System.Windows.Forms.View.Details
		'
		'hFloor
		'
		Me.hFloor.Text = ""
		'
		'hHeight
		'
		Me.hHeight.Text = ""
		Me.hHeight.Width = 70
		'
		'hX1
		'
		Me.hX1.Text = ""
		Me.hX1.Width = 14
		'
		'hX2
		'
		Me.hX2.Width = 14
		'
		'BtnAdd
		'
		Me.BtnAdd.BackColor = System.Drawing.SystemColors.Control
		Me.BtnAdd.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnAdd.Enabled = False
		Me.BtnAdd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnAdd.Location = New System.Drawing.Point(10, 238)
		Me.BtnAdd.Name = "BtnAdd"
		Me.BtnAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnAdd.Size = New System.Drawing.Size(72, 27)
		Me.BtnAdd.TabIndex = 0
		Me.BtnAdd.Text = "MSG2111"
		Me.BtnAdd.UseVisualStyleBackColor = False
		'
		'BtnDel
		'
		Me.BtnDel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnDel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnDel.Enabled = False
		Me.BtnDel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnDel.Location = New System.Drawing.Point(98, 238)
		Me.BtnDel.Name = "BtnDel"
		Me.BtnDel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnDel.Size = New System.Drawing.Size(72, 27)
		Me.BtnDel.TabIndex = 1
		Me.BtnDel.Text = "MSG2112"
		Me.BtnDel.UseVisualStyleBackColor = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.EdtH)
		Me.Frame2.Controls.Add(Me.EdtP)
		Me.Frame2.Controls.Add(Me.Chk2P)
		Me.Frame2.Controls.Add(Me.TxtMaxH)
		Me.Frame2.Controls.Add(Me.TxtMinH)
		Me.Frame2.Controls.Add(Me.TxtH)
		Me.Frame2.Controls.Add(Me.TxtMaxP)
		Me.Frame2.Controls.Add(Me.TxtMinP)
		Me.Frame2.Controls.Add(Me.TxtP)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(200, 8)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(256, 136)
		Me.Frame2.TabIndex = 2
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "MSG2120"
		'
		'EdtH
		'
		Me.EdtH.AcceptsReturn = True
		Me.EdtH.BackColor = System.Drawing.SystemColors.Window
		Me.EdtH.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtH.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtH.Location = New System.Drawing.Point(95, 46)
		Me.EdtH.MaxLength = 4
		Me.EdtH.Name = "EdtH"
		Me.EdtH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtH.Size = New System.Drawing.Size(62, 21)
		Me.EdtH.TabIndex = 2
		'
		'EdtP
		'
		Me.EdtP.AcceptsReturn = True
		Me.EdtP.BackColor = System.Drawing.SystemColors.Window
		Me.EdtP.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtP.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtP.Location = New System.Drawing.Point(95, 102)
		Me.EdtP.MaxLength = 4
		Me.EdtP.Name = "EdtP"
		Me.EdtP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtP.Size = New System.Drawing.Size(62, 21)
		Me.EdtP.TabIndex = 6
		'
		'Chk2P
		'
		Me.Chk2P.BackColor = System.Drawing.SystemColors.Control
		Me.Chk2P.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.Chk2P.Cursor = System.Windows.Forms.Cursors.Default
		Me.Chk2P.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Chk2P.Location = New System.Drawing.Point(16, 136)
		Me.Chk2P.Name = "Chk2P"
		Me.Chk2P.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Chk2P.Size = New System.Drawing.Size(121, 20)
		Me.Chk2P.TabIndex = 0
		Me.Chk2P.Text = "MSG2125"
		Me.Chk2P.UseVisualStyleBackColor = False
		Me.Chk2P.Visible = False
		'
		'TxtMaxH
		'
		Me.TxtMaxH.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMaxH.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMaxH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMaxH.Location = New System.Drawing.Point(165, 50)
		Me.TxtMaxH.Name = "TxtMaxH"
		Me.TxtMaxH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMaxH.Size = New System.Drawing.Size(70, 16)
		Me.TxtMaxH.TabIndex = 3
		Me.TxtMaxH.Text = "<="
		'
		'TxtMinH
		'
		Me.TxtMinH.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMinH.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMinH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMinH.Location = New System.Drawing.Point(18, 50)
		Me.TxtMinH.Name = "TxtMinH"
		Me.TxtMinH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMinH.Size = New System.Drawing.Size(70, 16)
		Me.TxtMinH.TabIndex = 1
		Me.TxtMinH.Text = "<="
		Me.TxtMinH.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtH
		'
		Me.TxtH.BackColor = System.Drawing.SystemColors.Control
		Me.TxtH.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtH.Location = New System.Drawing.Point(18, 24)
		Me.TxtH.Name = "TxtH"
		Me.TxtH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtH.Size = New System.Drawing.Size(224, 16)
		Me.TxtH.TabIndex = 0
		Me.TxtH.Text = "MSG2121"
		'
		'TxtMaxP
		'
		Me.TxtMaxP.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMaxP.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMaxP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMaxP.Location = New System.Drawing.Point(165, 106)
		Me.TxtMaxP.Name = "TxtMaxP"
		Me.TxtMaxP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMaxP.Size = New System.Drawing.Size(70, 16)
		Me.TxtMaxP.TabIndex = 7
		Me.TxtMaxP.Text = "<="
		'
		'TxtMinP
		'
		Me.TxtMinP.BackColor = System.Drawing.SystemColors.Control
		Me.TxtMinP.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtMinP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtMinP.Location = New System.Drawing.Point(18, 106)
		Me.TxtMinP.Name = "TxtMinP"
		Me.TxtMinP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtMinP.Size = New System.Drawing.Size(70, 16)
		Me.TxtMinP.TabIndex = 5
		Me.TxtMinP.Text = "<="
		Me.TxtMinP.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TxtP
		'
		Me.TxtP.BackColor = System.Drawing.SystemColors.Control
		Me.TxtP.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtP.Location = New System.Drawing.Point(18, 80)
		Me.TxtP.Name = "TxtP"
		Me.TxtP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtP.Size = New System.Drawing.Size(224, 16)
		Me.TxtP.TabIndex = 4
		Me.TxtP.Text = "MSG2124"
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.ChkPLUG1)
		Me.Frame3.Controls.Add(Me.ChkFeeder)
		Me.Frame3.Controls.Add(Me.Opt2)
		Me.Frame3.Controls.Add(Me.Opt1)
		Me.Frame3.Controls.Add(Me.Chk2PG)
		Me.Frame3.Controls.Add(Me.ChkSpring)
		Me.Frame3.Controls.Add(Me.ChkCantilever)
		Me.Frame3.Controls.Add(Me.ChkSpk)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(200, 152)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(256, 96)
		Me.Frame3.TabIndex = 3
		Me.Frame3.TabStop = False
		Me.Frame3.Text = "MSG2130"
		Me.Frame3.Visible = False
		'
		'ChkPLUG1
		'
		Me.ChkPLUG1.BackColor = System.Drawing.SystemColors.Control
		Me.ChkPLUG1.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkPLUG1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkPLUG1.Location = New System.Drawing.Point(158, 24)
		Me.ChkPLUG1.Name = "ChkPLUG1"
		Me.ChkPLUG1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkPLUG1.Size = New System.Drawing.Size(93, 38)
		Me.ChkPLUG1.TabIndex = 7
		Me.ChkPLUG1.Text = "MSG1026"
		Me.ChkPLUG1.UseVisualStyleBackColor = False
		Me.ChkPLUG1.Visible = False
		'
		'ChkFeeder
		'
		Me.ChkFeeder.BackColor = System.Drawing.SystemColors.Control
		Me.ChkFeeder.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkFeeder.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkFeeder.Location = New System.Drawing.Point(95, 16)
		Me.ChkFeeder.Name = "ChkFeeder"
		Me.ChkFeeder.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkFeeder.Size = New System.Drawing.Size(219, 20)
		Me.ChkFeeder.TabIndex = 6
		Me.ChkFeeder.Text = "MSG1010"
		Me.ChkFeeder.UseVisualStyleBackColor = False
		Me.ChkFeeder.Visible = False
		'
		'Opt2
		'
		Me.Opt2.Location = New System.Drawing.Point(18, 42)
		Me.Opt2.Name = "Opt2"
		Me.Opt2.Size = New System.Drawing.Size(139, 21)
		Me.Opt2.TabIndex = 3
		Me.Opt2.TabStop = True
		Me.Opt2.Text = "MSG2135"
		Me.Opt2.UseVisualStyleBackColor = True
		Me.Opt2.Visible = False
		'
		'Opt1
		'
		Me.Opt1.Location = New System.Drawing.Point(18, 24)
		Me.Opt1.Name = "Opt1"
		Me.Opt1.Size = New System.Drawing.Size(139, 21)
		Me.Opt1.TabIndex = 0
		Me.Opt1.TabStop = True
		Me.Opt1.Text = "MSG2134"
		Me.Opt1.UseVisualStyleBackColor = True
		Me.Opt1.Visible = False
		'
		'Chk2PG
		'
		Me.Chk2PG.BackColor = System.Drawing.SystemColors.Control
		Me.Chk2PG.Cursor = System.Windows.Forms.Cursors.Default
		Me.Chk2PG.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Chk2PG.Location = New System.Drawing.Point(18, 24)
		Me.Chk2PG.Name = "Chk2PG"
		Me.Chk2PG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Chk2PG.Size = New System.Drawing.Size(219, 20)
		Me.Chk2PG.TabIndex = 1
		Me.Chk2PG.Text = "MSG2131"
		Me.Chk2PG.UseVisualStyleBackColor = False
		Me.Chk2PG.Visible = False
		'
		'ChkSpring
		'
		Me.ChkSpring.BackColor = System.Drawing.SystemColors.Control
		Me.ChkSpring.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkSpring.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkSpring.Location = New System.Drawing.Point(18, 24)
		Me.ChkSpring.Name = "ChkSpring"
		Me.ChkSpring.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkSpring.Size = New System.Drawing.Size(219, 20)
		Me.ChkSpring.TabIndex = 2
		Me.ChkSpring.Text = "MSG2132"
		Me.ChkSpring.UseVisualStyleBackColor = False
		Me.ChkSpring.Visible = False
		'
		'ChkCantilever
		'
		Me.ChkCantilever.BackColor = System.Drawing.SystemColors.Control
		Me.ChkCantilever.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkCantilever.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkCantilever.Location = New System.Drawing.Point(18, 42)
		Me.ChkCantilever.Name = "ChkCantilever"
		Me.ChkCantilever.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkCantilever.Size = New System.Drawing.Size(219, 20)
		Me.ChkCantilever.TabIndex = 4
		Me.ChkCantilever.Text = "MSG2133"
		Me.ChkCantilever.UseVisualStyleBackColor = False
		Me.ChkCantilever.Visible = False
		'
		'ChkSpk
		'
		Me.ChkSpk.BackColor = System.Drawing.SystemColors.Control
		Me.ChkSpk.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkSpk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkSpk.Location = New System.Drawing.Point(18, 64)
		Me.ChkSpk.Name = "ChkSpk"
		Me.ChkSpk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkSpk.Size = New System.Drawing.Size(219, 20)
		Me.ChkSpk.TabIndex = 5
		Me.ChkSpk.Text = "MSG1414"
		Me.ChkSpk.UseVisualStyleBackColor = False
		Me.ChkSpk.Visible = False
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(384, 256)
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
		Me.BtnOK.Enabled = False
		Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnOK.Location = New System.Drawing.Point(304, 256)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 0
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'BtnNinv
		'
		Me.BtnNinv.Appearance = System.Windows.Forms.Appearance.Button
		Me.BtnNinv.BackColor = System.Drawing.SystemColors.Control
		Me.BtnNinv.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnNinv.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnNinv.Location = New System.Drawing.Point(200, 256)
		Me.BtnNinv.Name = "BtnNinv"
		Me.BtnNinv.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnNinv.Size = New System.Drawing.Size(96, 27)
		Me.BtnNinv.TabIndex = 5
		Me.BtnNinv.Text = "NINV"
		Me.BtnNinv.UseVisualStyleBackColor = False
		'
		'FrmJct
		'
		Me.FrmJct.BackColor = System.Drawing.SystemColors.Control
		Me.FrmJct.Controls.Add(Me.CbJct)
		Me.FrmJct.Controls.Add(Me.TxtJct)
		Me.FrmJct.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FrmJct.Location = New System.Drawing.Point(200, 296)
		Me.FrmJct.Name = "FrmJct"
		Me.FrmJct.Padding = New System.Windows.Forms.Padding(0)
		Me.FrmJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FrmJct.Size = New System.Drawing.Size(256, 48)
		Me.FrmJct.TabIndex = 31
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
		Me.CbJct.Location = New System.Drawing.Point(90, 16)
		Me.CbJct.Name = "CbJct"
		Me.CbJct.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbJct.Size = New System.Drawing.Size(152, 21)
		Me.CbJct.TabIndex = 25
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
		Me.TxtJct.TabIndex = 26
		Me.TxtJct.Text = "MSG"
		Me.TxtJct.Visible = False
		'
		'DlgWizard2
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(465, 293)
		Me.Controls.Add(Me.FrmJct)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.BtnNinv)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame1)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgWizard2"
		Me.Text = "MSG2100"
		Me.Frame1.ResumeLayout(False)
		Me.Frame2.ResumeLayout(False)
		Me.Frame2.PerformLayout()
		Me.Frame3.ResumeLayout(False)
		Me.FrmJct.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
End Class
