<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgImport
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
	Public WithEvents BtnImport As System.Windows.Forms.Button
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents EdtRes As System.Windows.Forms.TextBox
	Public WithEvents TxtInfo1 As System.Windows.Forms.Label
	Public WithEvents TxtInfo2 As System.Windows.Forms.Label
	Public WithEvents TxtBad As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents BtnSelect As System.Windows.Forms.Button
	Public WithEvents EdtFile As System.Windows.Forms.TextBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnImport = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.EdtRes = New System.Windows.Forms.TextBox
        Me.TxtInfo1 = New System.Windows.Forms.Label
        Me.TxtInfo2 = New System.Windows.Forms.Label
        Me.TxtBad = New System.Windows.Forms.Label
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.BtnSelect = New System.Windows.Forms.Button
        Me.EdtFile = New System.Windows.Forms.TextBox
        Me.DlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnImport
        '
        Me.BtnImport.BackColor = System.Drawing.SystemColors.Control
        Me.BtnImport.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnImport.Enabled = False
        Me.BtnImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnImport.Location = New System.Drawing.Point(248, 192)
        Me.BtnImport.Name = "BtnImport"
        Me.BtnImport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnImport.Size = New System.Drawing.Size(96, 27)
        Me.BtnImport.TabIndex = 0
        Me.BtnImport.Text = "MSG2501"
        Me.BtnImport.UseVisualStyleBackColor = False
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(352, 192)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "MSG201"
        Me.BtnCancel.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.EdtRes)
        Me.Frame2.Controls.Add(Me.TxtInfo1)
        Me.Frame2.Controls.Add(Me.TxtInfo2)
        Me.Frame2.Controls.Add(Me.TxtBad)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 72)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(416, 112)
        Me.Frame2.TabIndex = 3
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG510"
        '
        'EdtRes
        '
        Me.EdtRes.AcceptsReturn = True
        Me.EdtRes.BackColor = System.Drawing.SystemColors.Window
        Me.EdtRes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtRes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtRes.Location = New System.Drawing.Point(10, 15)
        Me.EdtRes.MaxLength = 0
        Me.EdtRes.Multiline = True
        Me.EdtRes.Name = "EdtRes"
        Me.EdtRes.ReadOnly = True
        Me.EdtRes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtRes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.EdtRes.Size = New System.Drawing.Size(400, 94)
        Me.EdtRes.TabIndex = 0
        Me.EdtRes.Visible = False
        '
        'TxtInfo1
        '
        Me.TxtInfo1.BackColor = System.Drawing.SystemColors.Control
        Me.TxtInfo1.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtInfo1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtInfo1.Location = New System.Drawing.Point(9, 15)
        Me.TxtInfo1.Name = "TxtInfo1"
        Me.TxtInfo1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtInfo1.Size = New System.Drawing.Size(119, 70)
        Me.TxtInfo1.TabIndex = 5
        '
        'TxtInfo2
        '
        Me.TxtInfo2.BackColor = System.Drawing.SystemColors.Control
        Me.TxtInfo2.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtInfo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtInfo2.Location = New System.Drawing.Point(131, 15)
        Me.TxtInfo2.Name = "TxtInfo2"
        Me.TxtInfo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtInfo2.Size = New System.Drawing.Size(275, 70)
        Me.TxtInfo2.TabIndex = 1
        '
        'TxtBad
        '
        Me.TxtBad.BackColor = System.Drawing.SystemColors.Control
        Me.TxtBad.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtBad.ForeColor = System.Drawing.Color.Red
        Me.TxtBad.Location = New System.Drawing.Point(131, 91)
        Me.TxtBad.Name = "TxtBad"
        Me.TxtBad.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtBad.Size = New System.Drawing.Size(275, 16)
        Me.TxtBad.TabIndex = 2
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.BtnSelect)
        Me.Frame1.Controls.Add(Me.EdtFile)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(416, 56)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG2510"
        '
        'BtnSelect
        '
        Me.BtnSelect.BackColor = System.Drawing.SystemColors.Control
        Me.BtnSelect.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnSelect.Location = New System.Drawing.Point(306, 16)
        Me.BtnSelect.Name = "BtnSelect"
        Me.BtnSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnSelect.Size = New System.Drawing.Size(96, 27)
        Me.BtnSelect.TabIndex = 1
        Me.BtnSelect.Text = "MSG2511"
        Me.BtnSelect.UseVisualStyleBackColor = False
        '
        'EdtFile
        '
        Me.EdtFile.AcceptsReturn = True
        Me.EdtFile.BackColor = System.Drawing.SystemColors.Window
        Me.EdtFile.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtFile.Enabled = False
        Me.EdtFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtFile.Location = New System.Drawing.Point(10, 16)
        Me.EdtFile.MaxLength = 0
        Me.EdtFile.Name = "EdtFile"
        Me.EdtFile.ReadOnly = True
        Me.EdtFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtFile.Size = New System.Drawing.Size(288, 21)
        Me.EdtFile.TabIndex = 0
        '
        'DlgImport
        '
        Me.AcceptButton = Me.BtnImport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(433, 230)
        Me.Controls.Add(Me.BtnImport)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgImport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG2500"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DlgOpenFile As System.Windows.Forms.OpenFileDialog
#End Region 
End Class
