Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DlgProp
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
	Public WithEvents EdtPos As System.Windows.Forms.TextBox
	Public WithEvents TxtPos As System.Windows.Forms.Label
	Public WithEvents EdtCom As System.Windows.Forms.TextBox
	Public WithEvents TxtCom As System.Windows.Forms.Label
	Public WithEvents EdtDim As System.Windows.Forms.TextBox
	Public WithEvents TxtDim As System.Windows.Forms.Label
	Public WithEvents EdtRef As System.Windows.Forms.TextBox
	Public WithEvents TxtRef As System.Windows.Forms.Label
	Public WithEvents TxtRun As System.Windows.Forms.Label
	Public WithEvents EdtRun As System.Windows.Forms.TextBox
	Public WithEvents EdtOpt As System.Windows.Forms.TextBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents EdtPol As System.Windows.Forms.TextBox
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents EdtRating As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents EdtProd As System.Windows.Forms.TextBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents EdtName As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.BtnCancel = New System.Windows.Forms.Button
		Me.BtnOK = New System.Windows.Forms.Button
		Me.EdtPos = New System.Windows.Forms.TextBox
		Me.TxtPos = New System.Windows.Forms.Label
		Me.EdtCom = New System.Windows.Forms.TextBox
		Me.TxtCom = New System.Windows.Forms.Label
		Me.EdtDim = New System.Windows.Forms.TextBox
		Me.TxtDim = New System.Windows.Forms.Label
		Me.EdtRef = New System.Windows.Forms.TextBox
		Me.TxtRef = New System.Windows.Forms.Label
		Me.TxtRun = New System.Windows.Forms.Label
		Me.EdtRun = New System.Windows.Forms.TextBox
		Me.EdtOpt = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.EdtPol = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.EdtRating = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.EdtProd = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.EdtName = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.TabCtrl = New System.Windows.Forms.TabControl
		Me.DEV = New System.Windows.Forms.TabPage
		Me.RUN = New System.Windows.Forms.TabPage
		Me.TabCtrl.SuspendLayout()
		Me.DEV.SuspendLayout()
		Me.RUN.SuspendLayout()
		Me.SuspendLayout()
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(368, 192)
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
		Me.BtnOK.Location = New System.Drawing.Point(288, 192)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 0
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'EdtPos
		'
		Me.EdtPos.AcceptsReturn = True
		Me.EdtPos.BackColor = System.Drawing.SystemColors.Control
		Me.EdtPos.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtPos.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtPos.Location = New System.Drawing.Point(89, 121)
		Me.EdtPos.MaxLength = 20
		Me.EdtPos.Name = "EdtPos"
		Me.EdtPos.ReadOnly = True
		Me.EdtPos.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtPos.Size = New System.Drawing.Size(57, 21)
		Me.EdtPos.TabIndex = 11
		Me.EdtPos.TabStop = False
		'
		'TxtPos
		'
		Me.TxtPos.BackColor = System.Drawing.SystemColors.Control
		Me.TxtPos.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtPos.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtPos.Location = New System.Drawing.Point(5, 124)
		Me.TxtPos.Name = "TxtPos"
		Me.TxtPos.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtPos.Size = New System.Drawing.Size(80, 16)
		Me.TxtPos.TabIndex = 10
		Me.TxtPos.Text = "MSG1720"
		'
		'EdtCom
		'
		Me.EdtCom.AcceptsReturn = True
		Me.EdtCom.BackColor = System.Drawing.SystemColors.Window
		Me.EdtCom.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtCom.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtCom.Location = New System.Drawing.Point(89, 93)
		Me.EdtCom.MaxLength = 40
		Me.EdtCom.Name = "EdtCom"
		Me.EdtCom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtCom.Size = New System.Drawing.Size(255, 21)
		Me.EdtCom.TabIndex = 9
		'
		'TxtCom
		'
		Me.TxtCom.BackColor = System.Drawing.SystemColors.Control
		Me.TxtCom.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtCom.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtCom.Location = New System.Drawing.Point(5, 96)
		Me.TxtCom.Name = "TxtCom"
		Me.TxtCom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtCom.Size = New System.Drawing.Size(80, 16)
		Me.TxtCom.TabIndex = 8
		Me.TxtCom.Text = "MSG1724"
		'
		'EdtDim
		'
		Me.EdtDim.AcceptsReturn = True
		Me.EdtDim.BackColor = System.Drawing.SystemColors.Window
		Me.EdtDim.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtDim.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtDim.Location = New System.Drawing.Point(89, 65)
		Me.EdtDim.MaxLength = 50
		Me.EdtDim.Name = "EdtDim"
		Me.EdtDim.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtDim.Size = New System.Drawing.Size(327, 21)
		Me.EdtDim.TabIndex = 7
		'
		'TxtDim
		'
		Me.TxtDim.BackColor = System.Drawing.SystemColors.Control
		Me.TxtDim.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtDim.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtDim.Location = New System.Drawing.Point(5, 68)
		Me.TxtDim.Name = "TxtDim"
		Me.TxtDim.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtDim.Size = New System.Drawing.Size(80, 16)
		Me.TxtDim.TabIndex = 6
		Me.TxtDim.Text = "MSG1723"
		'
		'EdtRef
		'
		Me.EdtRef.AcceptsReturn = True
		Me.EdtRef.BackColor = System.Drawing.SystemColors.Window
		Me.EdtRef.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtRef.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtRef.Location = New System.Drawing.Point(89, 37)
		Me.EdtRef.MaxLength = 20
		Me.EdtRef.Name = "EdtRef"
		Me.EdtRef.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtRef.Size = New System.Drawing.Size(127, 21)
		Me.EdtRef.TabIndex = 5
		'
		'TxtRef
		'
		Me.TxtRef.BackColor = System.Drawing.SystemColors.Control
		Me.TxtRef.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtRef.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtRef.Location = New System.Drawing.Point(5, 40)
		Me.TxtRef.Name = "TxtRef"
		Me.TxtRef.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtRef.Size = New System.Drawing.Size(80, 16)
		Me.TxtRef.TabIndex = 4
		Me.TxtRef.Text = "MSG1722"
		'
		'TxtRun
		'
		Me.TxtRun.BackColor = System.Drawing.SystemColors.Control
		Me.TxtRun.Cursor = System.Windows.Forms.Cursors.Default
		Me.TxtRun.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TxtRun.Location = New System.Drawing.Point(5, 12)
		Me.TxtRun.Name = "TxtRun"
		Me.TxtRun.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtRun.Size = New System.Drawing.Size(80, 16)
		Me.TxtRun.TabIndex = 2
		Me.TxtRun.Text = "MSG2220"
		'
		'EdtRun
		'
		Me.EdtRun.AcceptsReturn = True
		Me.EdtRun.BackColor = System.Drawing.SystemColors.Control
		Me.EdtRun.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtRun.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtRun.Location = New System.Drawing.Point(89, 9)
		Me.EdtRun.MaxLength = 20
		Me.EdtRun.Name = "EdtRun"
		Me.EdtRun.ReadOnly = True
		Me.EdtRun.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtRun.Size = New System.Drawing.Size(182, 21)
		Me.EdtRun.TabIndex = 3
		Me.EdtRun.TabStop = False
		'
		'EdtOpt
		'
		Me.EdtOpt.AcceptsReturn = True
		Me.EdtOpt.BackColor = System.Drawing.SystemColors.Control
		Me.EdtOpt.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtOpt.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtOpt.Location = New System.Drawing.Point(89, 121)
		Me.EdtOpt.MaxLength = 20
		Me.EdtOpt.Name = "EdtOpt"
		Me.EdtOpt.ReadOnly = True
		Me.EdtOpt.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtOpt.Size = New System.Drawing.Size(255, 21)
		Me.EdtOpt.TabIndex = 9
		Me.EdtOpt.TabStop = False
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(5, 124)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(80, 16)
		Me.Label5.TabIndex = 8
		Me.Label5.Text = "MSG650"
		'
		'EdtPol
		'
		Me.EdtPol.AcceptsReturn = True
		Me.EdtPol.BackColor = System.Drawing.SystemColors.Control
		Me.EdtPol.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtPol.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtPol.Location = New System.Drawing.Point(89, 93)
		Me.EdtPol.MaxLength = 20
		Me.EdtPol.Name = "EdtPol"
		Me.EdtPol.ReadOnly = True
		Me.EdtPol.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtPol.Size = New System.Drawing.Size(167, 21)
		Me.EdtPol.TabIndex = 7
		Me.EdtPol.TabStop = False
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(5, 96)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(80, 16)
		Me.Label4.TabIndex = 6
		Me.Label4.Text = "MSG640"
		'
		'EdtRating
		'
		Me.EdtRating.AcceptsReturn = True
		Me.EdtRating.BackColor = System.Drawing.SystemColors.Control
		Me.EdtRating.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtRating.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtRating.Location = New System.Drawing.Point(89, 65)
		Me.EdtRating.MaxLength = 20
		Me.EdtRating.Name = "EdtRating"
		Me.EdtRating.ReadOnly = True
		Me.EdtRating.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtRating.Size = New System.Drawing.Size(87, 21)
		Me.EdtRating.TabIndex = 5
		Me.EdtRating.TabStop = False
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(5, 68)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(80, 16)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "MSG630"
		'
		'EdtProd
		'
		Me.EdtProd.AcceptsReturn = True
		Me.EdtProd.BackColor = System.Drawing.SystemColors.Control
		Me.EdtProd.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtProd.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtProd.Location = New System.Drawing.Point(89, 37)
		Me.EdtProd.MaxLength = 20
		Me.EdtProd.Name = "EdtProd"
		Me.EdtProd.ReadOnly = True
		Me.EdtProd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtProd.Size = New System.Drawing.Size(327, 21)
		Me.EdtProd.TabIndex = 3
		Me.EdtProd.TabStop = False
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(5, 40)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(80, 16)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "MSG610"
		'
		'EdtName
		'
		Me.EdtName.AcceptsReturn = True
		Me.EdtName.BackColor = System.Drawing.SystemColors.Control
		Me.EdtName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtName.Location = New System.Drawing.Point(89, 9)
		Me.EdtName.MaxLength = 20
		Me.EdtName.Name = "EdtName"
		Me.EdtName.ReadOnly = True
		Me.EdtName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtName.Size = New System.Drawing.Size(182, 21)
		Me.EdtName.TabIndex = 1
		Me.EdtName.TabStop = False
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(5, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(80, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "MSG602"
		'
		'TabCtrl
		'
		Me.TabCtrl.Controls.Add(Me.DEV)
		Me.TabCtrl.Controls.Add(Me.RUN)
		Me.TabCtrl.Location = New System.Drawing.Point(12, 12)
		Me.TabCtrl.Name = "TabCtrl"
		Me.TabCtrl.SelectedIndex = 0
		Me.TabCtrl.Size = New System.Drawing.Size(428, 174)
		Me.TabCtrl.TabIndex = 2
		'
		'DEV
		'
		Me.DEV.BackColor = System.Drawing.SystemColors.Control
		Me.DEV.Controls.Add(Me.TxtRun)
		Me.DEV.Controls.Add(Me.EdtRun)
		Me.DEV.Controls.Add(Me.TxtRef)
		Me.DEV.Controls.Add(Me.EdtPos)
		Me.DEV.Controls.Add(Me.EdtRef)
		Me.DEV.Controls.Add(Me.TxtPos)
		Me.DEV.Controls.Add(Me.TxtDim)
		Me.DEV.Controls.Add(Me.EdtCom)
		Me.DEV.Controls.Add(Me.EdtDim)
		Me.DEV.Controls.Add(Me.TxtCom)
		Me.DEV.Location = New System.Drawing.Point(4, 22)
		Me.DEV.Name = "DEV"
		Me.DEV.Padding = New System.Windows.Forms.Padding(3)
		Me.DEV.Size = New System.Drawing.Size(420, 148)
		Me.DEV.TabIndex = 0
		Me.DEV.Text = "MSG2210"
		'
		'RUN
		'
		Me.RUN.BackColor = System.Drawing.SystemColors.Control
		Me.RUN.Controls.Add(Me.Label1)
		Me.RUN.Controls.Add(Me.EdtName)
		Me.RUN.Controls.Add(Me.Label2)
		Me.RUN.Controls.Add(Me.EdtProd)
		Me.RUN.Controls.Add(Me.Label3)
		Me.RUN.Controls.Add(Me.EdtRating)
		Me.RUN.Controls.Add(Me.Label4)
		Me.RUN.Controls.Add(Me.EdtPol)
		Me.RUN.Controls.Add(Me.Label5)
		Me.RUN.Controls.Add(Me.EdtOpt)
		Me.RUN.Location = New System.Drawing.Point(4, 22)
		Me.RUN.Name = "RUN"
		Me.RUN.Padding = New System.Windows.Forms.Padding(3)
		Me.RUN.Size = New System.Drawing.Size(420, 148)
		Me.RUN.TabIndex = 1
		Me.RUN.Text = "MSG2220"
		'
		'DlgProp
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(450, 230)
		Me.Controls.Add(Me.TabCtrl)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgProp"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG2200"
		Me.TabCtrl.ResumeLayout(False)
		Me.DEV.ResumeLayout(False)
		Me.DEV.PerformLayout()
		Me.RUN.ResumeLayout(False)
		Me.RUN.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents TabCtrl As System.Windows.Forms.TabControl
	Friend WithEvents DEV As System.Windows.Forms.TabPage
	Friend WithEvents RUN As System.Windows.Forms.TabPage
#End Region 
End Class
