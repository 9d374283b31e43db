<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgSetup
	Inherits System.Windows.Forms.Form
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
	Public WithEvents CbSize As System.Windows.Forms.ComboBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents TxtStd As System.Windows.Forms.Label
	Public WithEvents Img As System.Windows.Forms.PictureBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents CbLayout As System.Windows.Forms.ComboBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents CbModel As System.Windows.Forms.ComboBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Frame1 = New System.Windows.Forms.GroupBox()
		Me.OptOrientV = New System.Windows.Forms.RadioButton()
		Me.OptOrientH = New System.Windows.Forms.RadioButton()
		Me.CbSize = New System.Windows.Forms.ComboBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.TxtStd = New System.Windows.Forms.Label()
		Me.Img = New System.Windows.Forms.PictureBox()
		Me.BtnCancel = New System.Windows.Forms.Button()
		Me.BtnOK = New System.Windows.Forms.Button()
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.CbLayout = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Frame3 = New System.Windows.Forms.GroupBox()
		Me.CbModel = New System.Windows.Forms.ComboBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Frame1.SuspendLayout()
		CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Frame2.SuspendLayout()
		Me.Frame3.SuspendLayout()
		Me.SuspendLayout()
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.OptOrientV)
		Me.Frame1.Controls.Add(Me.OptOrientH)
		Me.Frame1.Controls.Add(Me.CbSize)
		Me.Frame1.Controls.Add(Me.Label1)
		Me.Frame1.Controls.Add(Me.TxtStd)
		Me.Frame1.Controls.Add(Me.Img)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(7, 70)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(364, 105)
		Me.Frame1.TabIndex = 3
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "MSG1510"
		'
		'OptOrientV
		'
		Me.OptOrientV.Location = New System.Drawing.Point(121, 71)
		Me.OptOrientV.Name = "OptOrientV"
		Me.OptOrientV.Size = New System.Drawing.Size(147, 21)
		Me.OptOrientV.TabIndex = 46
		Me.OptOrientV.TabStop = True
		Me.OptOrientV.Text = "MSG1514"
		Me.OptOrientV.UseVisualStyleBackColor = True
		'
		'OptOrientH
		'
		Me.OptOrientH.Location = New System.Drawing.Point(121, 50)
		Me.OptOrientH.Name = "OptOrientH"
		Me.OptOrientH.Size = New System.Drawing.Size(147, 21)
		Me.OptOrientH.TabIndex = 45
		Me.OptOrientH.TabStop = True
		Me.OptOrientH.Text = "MSG1513"
		Me.OptOrientH.UseVisualStyleBackColor = True
		'
		'CbSize
		'
		Me.CbSize.BackColor = System.Drawing.SystemColors.Window
		Me.CbSize.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbSize.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbSize.Location = New System.Drawing.Point(121, 22)
		Me.CbSize.Name = "CbSize"
		Me.CbSize.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbSize.Size = New System.Drawing.Size(104, 21)
		Me.CbSize.TabIndex = 1
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(16, 26)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(98, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "MSG1511"
		'
		'TxtStd
		'
		Me.TxtStd.BackColor = System.Drawing.SystemColors.Control
		Me.TxtStd.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtStd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtStd.Location = New System.Drawing.Point(16, 55)
		Me.TxtStd.Name = "TxtStd"
		Me.TxtStd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtStd.Size = New System.Drawing.Size(98, 16)
		Me.TxtStd.TabIndex = 2
		Me.TxtStd.Text = "MSG1512"
		'
		'Img
		'
		Me.Img.Cursor = System.Windows.Forms.Cursors.Default
		Me.Img.Location = New System.Drawing.Point(289, 50)
		Me.Img.Name = "Img"
		Me.Img.Size = New System.Drawing.Size(42, 42)
		Me.Img.TabIndex = 7
		Me.Img.TabStop = False
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(297, 245)
		Me.BtnCancel.Name = "BtnCancel"
		Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
		Me.BtnCancel.TabIndex = 6
		Me.BtnCancel.Text = "MSG201"
		Me.BtnCancel.UseVisualStyleBackColor = False
		'
		'BtnOK
		'
		Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
		Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnOK.Enabled = False
		Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnOK.Location = New System.Drawing.Point(217, 245)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 7
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.CbLayout)
		Me.Frame2.Controls.Add(Me.Label2)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(7, 7)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(364, 56)
		Me.Frame2.TabIndex = 8
		Me.Frame2.TabStop = False
		Me.Frame2.Text = "MSG1520"
		'
		'CbLayout
		'
		Me.CbLayout.BackColor = System.Drawing.SystemColors.Window
		Me.CbLayout.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbLayout.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbLayout.Location = New System.Drawing.Point(121, 22)
		Me.CbLayout.Name = "CbLayout"
		Me.CbLayout.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbLayout.Size = New System.Drawing.Size(231, 21)
		Me.CbLayout.TabIndex = 9
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(16, 26)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(98, 16)
		Me.Label2.TabIndex = 10
		Me.Label2.Text = "MSG1521"
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Controls.Add(Me.CbModel)
		Me.Frame3.Controls.Add(Me.Label3)
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(7, 182)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(364, 56)
		Me.Frame3.TabIndex = 11
		Me.Frame3.TabStop = False
		Me.Frame3.Text = "MSG1530"
		'
		'CbModel
		'
		Me.CbModel.BackColor = System.Drawing.SystemColors.Window
		Me.CbModel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CbModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CbModel.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CbModel.Location = New System.Drawing.Point(121, 22)
		Me.CbModel.Name = "CbModel"
		Me.CbModel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CbModel.Size = New System.Drawing.Size(231, 21)
		Me.CbModel.TabIndex = 12
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(16, 26)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(98, 16)
		Me.Label3.TabIndex = 13
		Me.Label3.Text = "MSG1531"
		'
		'DlgSetup
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(380, 282)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame3)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgSetup"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1500"
		Me.Frame1.ResumeLayout(False)
		CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Frame2.ResumeLayout(False)
		Me.Frame3.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents OptOrientV As System.Windows.Forms.RadioButton
	Friend WithEvents OptOrientH As System.Windows.Forms.RadioButton
#End Region
End Class
