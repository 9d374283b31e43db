<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgNewRun
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New
		'This call is required by the Windows Form Designer.
		InitializeComponent
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents EdtName As System.Windows.Forms.TextBox
	Public WithEvents CbProduct As System.Windows.Forms.ComboBox
	Public WithEvents CbRating As System.Windows.Forms.ComboBox
	Public WithEvents CbPolarity As System.Windows.Forms.ComboBox
	Public WithEvents CbOption1 As System.Windows.Forms.ComboBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents CbLayer As System.Windows.Forms.ComboBox
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents EdtComment As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.BtnCancel = New System.Windows.Forms.Button
Me.BtnOK = New System.Windows.Forms.Button
Me.EdtName = New System.Windows.Forms.TextBox
Me.Frame1 = New System.Windows.Forms.GroupBox
Me.CbProduct = New System.Windows.Forms.ComboBox
Me.CbRating = New System.Windows.Forms.ComboBox
Me.CbPolarity = New System.Windows.Forms.ComboBox
Me.CbOption1 = New System.Windows.Forms.ComboBox
Me.Label2 = New System.Windows.Forms.Label
Me.Label3 = New System.Windows.Forms.Label
Me.Label4 = New System.Windows.Forms.Label
Me.Label5 = New System.Windows.Forms.Label
Me.Frame2 = New System.Windows.Forms.GroupBox
Me.CbLayer = New System.Windows.Forms.ComboBox
Me.Label6 = New System.Windows.Forms.Label
Me.EdtComment = New System.Windows.Forms.TextBox
Me.Label1 = New System.Windows.Forms.Label
Me.Label7 = New System.Windows.Forms.Label
Me.ChkPlus = New System.Windows.Forms.CheckBox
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
Me.BtnCancel.Location = New System.Drawing.Point(395, 294)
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
Me.BtnOK.Location = New System.Drawing.Point(315, 294)
Me.BtnOK.Name = "BtnOK"
Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.BtnOK.Size = New System.Drawing.Size(72, 27)
Me.BtnOK.TabIndex = 0
Me.BtnOK.Text = "MSG200"
Me.BtnOK.UseVisualStyleBackColor = False
'
'EdtName
'
Me.EdtName.AcceptsReturn = True
Me.EdtName.BackColor = System.Drawing.SystemColors.Window
Me.EdtName.Cursor = System.Windows.Forms.Cursors.IBeam
Me.EdtName.ForeColor = System.Drawing.SystemColors.WindowText
Me.EdtName.Location = New System.Drawing.Point(112, 14)
Me.EdtName.MaxLength = 20
Me.EdtName.Name = "EdtName"
Me.EdtName.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.EdtName.Size = New System.Drawing.Size(182, 21)
Me.EdtName.TabIndex = 3
'
'Frame1
'
Me.Frame1.BackColor = System.Drawing.SystemColors.Control
Me.Frame1.Controls.Add(Me.ChkPlus)
Me.Frame1.Controls.Add(Me.CbProduct)
Me.Frame1.Controls.Add(Me.CbRating)
Me.Frame1.Controls.Add(Me.CbPolarity)
Me.Frame1.Controls.Add(Me.CbOption1)
Me.Frame1.Controls.Add(Me.Label2)
Me.Frame1.Controls.Add(Me.Label3)
Me.Frame1.Controls.Add(Me.Label4)
Me.Frame1.Controls.Add(Me.Label5)
Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame1.Location = New System.Drawing.Point(14, 77)
Me.Frame1.Name = "Frame1"
Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame1.Size = New System.Drawing.Size(455, 140)
Me.Frame1.TabIndex = 6
Me.Frame1.TabStop = False
Me.Frame1.Text = "MSG603"
'
'CbProduct
'
Me.CbProduct.BackColor = System.Drawing.SystemColors.Window
Me.CbProduct.Cursor = System.Windows.Forms.Cursors.Default
Me.CbProduct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.CbProduct.ForeColor = System.Drawing.SystemColors.WindowText
Me.CbProduct.Location = New System.Drawing.Point(100, 22)
Me.CbProduct.Name = "CbProduct"
Me.CbProduct.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CbProduct.Size = New System.Drawing.Size(344, 21)
Me.CbProduct.TabIndex = 1
'
'CbRating
'
Me.CbRating.BackColor = System.Drawing.SystemColors.Window
Me.CbRating.Cursor = System.Windows.Forms.Cursors.Default
Me.CbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.CbRating.Enabled = False
Me.CbRating.ForeColor = System.Drawing.SystemColors.WindowText
Me.CbRating.Location = New System.Drawing.Point(100, 50)
Me.CbRating.Name = "CbRating"
Me.CbRating.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CbRating.Size = New System.Drawing.Size(104, 21)
Me.CbRating.TabIndex = 3
'
'CbPolarity
'
Me.CbPolarity.BackColor = System.Drawing.SystemColors.Window
Me.CbPolarity.Cursor = System.Windows.Forms.Cursors.Default
Me.CbPolarity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.CbPolarity.Enabled = False
Me.CbPolarity.ForeColor = System.Drawing.SystemColors.WindowText
Me.CbPolarity.Location = New System.Drawing.Point(100, 78)
Me.CbPolarity.Name = "CbPolarity"
Me.CbPolarity.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CbPolarity.Size = New System.Drawing.Size(184, 21)
Me.CbPolarity.TabIndex = 5
'
'CbOption1
'
Me.CbOption1.BackColor = System.Drawing.SystemColors.Window
Me.CbOption1.Cursor = System.Windows.Forms.Cursors.Default
Me.CbOption1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.CbOption1.Enabled = False
Me.CbOption1.ForeColor = System.Drawing.SystemColors.WindowText
Me.CbOption1.Location = New System.Drawing.Point(100, 106)
Me.CbOption1.Name = "CbOption1"
Me.CbOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CbOption1.Size = New System.Drawing.Size(272, 21)
Me.CbOption1.TabIndex = 7
'
'Label2
'
Me.Label2.BackColor = System.Drawing.SystemColors.Control
Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label2.Location = New System.Drawing.Point(16, 27)
Me.Label2.Name = "Label2"
Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label2.Size = New System.Drawing.Size(80, 16)
Me.Label2.TabIndex = 0
Me.Label2.Text = "MSG610"
'
'Label3
'
Me.Label3.BackColor = System.Drawing.SystemColors.Control
Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label3.Location = New System.Drawing.Point(16, 55)
Me.Label3.Name = "Label3"
Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label3.Size = New System.Drawing.Size(80, 16)
Me.Label3.TabIndex = 2
Me.Label3.Text = "MSG630"
'
'Label4
'
Me.Label4.BackColor = System.Drawing.SystemColors.Control
Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label4.Location = New System.Drawing.Point(16, 83)
Me.Label4.Name = "Label4"
Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label4.Size = New System.Drawing.Size(80, 16)
Me.Label4.TabIndex = 4
Me.Label4.Text = "MSG640"
'
'Label5
'
Me.Label5.BackColor = System.Drawing.SystemColors.Control
Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label5.Location = New System.Drawing.Point(16, 111)
Me.Label5.Name = "Label5"
Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label5.Size = New System.Drawing.Size(80, 16)
Me.Label5.TabIndex = 6
Me.Label5.Text = "MSG650"
'
'Frame2
'
Me.Frame2.BackColor = System.Drawing.SystemColors.Control
Me.Frame2.Controls.Add(Me.CbLayer)
Me.Frame2.Controls.Add(Me.Label6)
Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
Me.Frame2.Location = New System.Drawing.Point(14, 224)
Me.Frame2.Name = "Frame2"
Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame2.Size = New System.Drawing.Size(455, 56)
Me.Frame2.TabIndex = 7
Me.Frame2.TabStop = False
Me.Frame2.Text = "MSG604"
'
'CbLayer
'
Me.CbLayer.BackColor = System.Drawing.SystemColors.Window
Me.CbLayer.Cursor = System.Windows.Forms.Cursors.Default
Me.CbLayer.ForeColor = System.Drawing.SystemColors.WindowText
Me.CbLayer.Location = New System.Drawing.Point(100, 22)
Me.CbLayer.Name = "CbLayer"
Me.CbLayer.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.CbLayer.Size = New System.Drawing.Size(184, 21)
Me.CbLayer.TabIndex = 1
'
'Label6
'
Me.Label6.BackColor = System.Drawing.SystemColors.Control
Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label6.Location = New System.Drawing.Point(16, 27)
Me.Label6.Name = "Label6"
Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label6.Size = New System.Drawing.Size(80, 16)
Me.Label6.TabIndex = 0
Me.Label6.Text = "MSG670"
'
'EdtComment
'
Me.EdtComment.AcceptsReturn = True
Me.EdtComment.BackColor = System.Drawing.SystemColors.Window
Me.EdtComment.Cursor = System.Windows.Forms.Cursors.IBeam
Me.EdtComment.ForeColor = System.Drawing.SystemColors.WindowText
Me.EdtComment.Location = New System.Drawing.Point(112, 42)
Me.EdtComment.MaxLength = 0
Me.EdtComment.Name = "EdtComment"
Me.EdtComment.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.EdtComment.Size = New System.Drawing.Size(343, 21)
Me.EdtComment.TabIndex = 5
'
'Label1
'
Me.Label1.BackColor = System.Drawing.SystemColors.Control
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label1.Location = New System.Drawing.Point(28, 19)
Me.Label1.Name = "Label1"
Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label1.Size = New System.Drawing.Size(80, 16)
Me.Label1.TabIndex = 2
Me.Label1.Text = "MSG602"
'
'Label7
'
Me.Label7.BackColor = System.Drawing.SystemColors.Control
Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
Me.Label7.Location = New System.Drawing.Point(28, 47)
Me.Label7.Name = "Label7"
Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label7.Size = New System.Drawing.Size(80, 16)
Me.Label7.TabIndex = 4
Me.Label7.Text = "MSG513"
'
'ChkPlus
'
Me.ChkPlus.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
Me.ChkPlus.Location = New System.Drawing.Point(224, 54)
Me.ChkPlus.Name = "ChkPlus"
Me.ChkPlus.Size = New System.Drawing.Size(220, 17)
Me.ChkPlus.TabIndex = 8
Me.ChkPlus.Text = "MSG656"
Me.ChkPlus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
Me.ChkPlus.UseVisualStyleBackColor = True
Me.ChkPlus.Visible = False
'
'DlgNewRun
'
Me.AcceptButton = Me.BtnOK
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Control
Me.CancelButton = Me.BtnCancel
Me.ClientSize = New System.Drawing.Size(482, 334)
Me.Controls.Add(Me.BtnCancel)
Me.Controls.Add(Me.BtnOK)
Me.Controls.Add(Me.EdtName)
Me.Controls.Add(Me.Frame1)
Me.Controls.Add(Me.Frame2)
Me.Controls.Add(Me.EdtComment)
Me.Controls.Add(Me.Label1)
Me.Controls.Add(Me.Label7)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Location = New System.Drawing.Point(3, 28)
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "DlgNewRun"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
Me.Text = "MSG600"
Me.Frame1.ResumeLayout(False)
Me.Frame2.ResumeLayout(False)
Me.ResumeLayout(False)
Me.PerformLayout

End Sub
    Friend WithEvents ChkPlus As System.Windows.Forms.CheckBox
#End Region 
End Class
