<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgRev
#Region "Code généré par le Concepteur Windows Form "
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	Private components As System.ComponentModel.IContainer
	
	'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
	'Elle peut être modifiée à l'aide du Concepteur Windows Form.  Ne la modifiez pas à l'aide de l'éditeur de code.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.BtnCancel = New System.Windows.Forms.Button
		Me.BtnOK = New System.Windows.Forms.Button
		Me.EdtModif = New System.Windows.Forms.TextBox
		Me.EdtInd = New System.Windows.Forms.TextBox
		Me.EdtDate = New System.Windows.Forms.TextBox
		Me.EdtDrawn = New System.Windows.Forms.TextBox
		Me.EdtChecked = New System.Windows.Forms.TextBox
		Me.EdtApproved = New System.Windows.Forms.TextBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.lstModif = New System.Windows.Forms.ListView
		Me.hInd = New System.Windows.Forms.ColumnHeader
		Me.hDate = New System.Windows.Forms.ColumnHeader
		Me.hModif = New System.Windows.Forms.ColumnHeader
		Me.SuspendLayout()
		'
		'BtnCancel
		'
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BtnCancel.Location = New System.Drawing.Point(213, 280)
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
		Me.BtnOK.Location = New System.Drawing.Point(133, 280)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BtnOK.Size = New System.Drawing.Size(72, 27)
		Me.BtnOK.TabIndex = 0
		Me.BtnOK.Text = "MSG200"
		Me.BtnOK.UseVisualStyleBackColor = False
		'
		'EdtModif
		'
		Me.EdtModif.AcceptsReturn = True
		Me.EdtModif.BackColor = System.Drawing.SystemColors.Window
		Me.EdtModif.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtModif.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtModif.Location = New System.Drawing.Point(98, 161)
		Me.EdtModif.MaxLength = 0
		Me.EdtModif.Name = "EdtModif"
		Me.EdtModif.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtModif.Size = New System.Drawing.Size(189, 21)
		Me.EdtModif.TabIndex = 4
		'
		'EdtInd
		'
		Me.EdtInd.AcceptsReturn = True
		Me.EdtInd.BackColor = System.Drawing.SystemColors.Control
		Me.EdtInd.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtInd.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtInd.Location = New System.Drawing.Point(7, 161)
		Me.EdtInd.MaxLength = 2
		Me.EdtInd.Name = "EdtInd"
		Me.EdtInd.ReadOnly = True
		Me.EdtInd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtInd.Size = New System.Drawing.Size(28, 21)
		Me.EdtInd.TabIndex = 2
		Me.EdtInd.TabStop = False
		'
		'EdtDate
		'
		Me.EdtDate.AcceptsReturn = True
		Me.EdtDate.BackColor = System.Drawing.SystemColors.Control
		Me.EdtDate.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtDate.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtDate.Location = New System.Drawing.Point(35, 161)
		Me.EdtDate.MaxLength = 2
		Me.EdtDate.Name = "EdtDate"
		Me.EdtDate.ReadOnly = True
		Me.EdtDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtDate.Size = New System.Drawing.Size(63, 21)
		Me.EdtDate.TabIndex = 3
		'
		'EdtDrawn
		'
		Me.EdtDrawn.AcceptsReturn = True
		Me.EdtDrawn.BackColor = System.Drawing.SystemColors.Window
		Me.EdtDrawn.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtDrawn.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtDrawn.Location = New System.Drawing.Point(98, 189)
		Me.EdtDrawn.MaxLength = 15
		Me.EdtDrawn.Name = "EdtDrawn"
		Me.EdtDrawn.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtDrawn.Size = New System.Drawing.Size(99, 21)
		Me.EdtDrawn.TabIndex = 6
		'
		'EdtChecked
		'
		Me.EdtChecked.AcceptsReturn = True
		Me.EdtChecked.BackColor = System.Drawing.SystemColors.Window
		Me.EdtChecked.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtChecked.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtChecked.Location = New System.Drawing.Point(98, 217)
		Me.EdtChecked.MaxLength = 15
		Me.EdtChecked.Name = "EdtChecked"
		Me.EdtChecked.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtChecked.Size = New System.Drawing.Size(99, 21)
		Me.EdtChecked.TabIndex = 8
		'
		'EdtApproved
		'
		Me.EdtApproved.AcceptsReturn = True
		Me.EdtApproved.BackColor = System.Drawing.SystemColors.Window
		Me.EdtApproved.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.EdtApproved.ForeColor = System.Drawing.SystemColors.WindowText
		Me.EdtApproved.Location = New System.Drawing.Point(98, 245)
		Me.EdtApproved.MaxLength = 15
		Me.EdtApproved.Name = "EdtApproved"
		Me.EdtApproved.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.EdtApproved.Size = New System.Drawing.Size(99, 21)
		Me.EdtApproved.TabIndex = 10
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(14, 194)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(80, 16)
		Me.Label1.TabIndex = 5
		Me.Label1.Text = "MSG1652"
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(14, 222)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(80, 16)
		Me.Label2.TabIndex = 7
		Me.Label2.Text = "MSG1653"
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(14, 250)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(80, 16)
		Me.Label3.TabIndex = 9
		Me.Label3.Text = "MSG1654"
		'
		'lstModif
		'
		Me.lstModif.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hInd, Me.hDate, Me.hModif})
		Me.lstModif.FullRowSelect = True
		Me.lstModif.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
		Me.lstModif.HideSelection = False
		Me.lstModif.Location = New System.Drawing.Point(7, 14)
		Me.lstModif.MultiSelect = False
		Me.lstModif.Name = "lstModif"
		Me.lstModif.Size = New System.Drawing.Size(278, 134)
		Me.lstModif.TabIndex = 11
		Me.lstModif.UseCompatibleStateImageBehavior = False
		Me.lstModif.View = System.Windows.Forms.View.Details
		'
		'hInd
		'
		Me.hInd.Text = ""
		Me.hInd.Width = 28
		'
		'hDate
		'
		Me.hDate.Text = ""
		'
		'hModif
		'
		Me.hModif.Text = ""
		Me.hModif.Width = 185
		'
		'DlgRev
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(293, 318)
		Me.Controls.Add(Me.lstModif)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.EdtModif)
		Me.Controls.Add(Me.EdtInd)
		Me.Controls.Add(Me.EdtDate)
		Me.Controls.Add(Me.EdtDrawn)
		Me.Controls.Add(Me.EdtChecked)
		Me.Controls.Add(Me.EdtApproved)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label3)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Location = New System.Drawing.Point(3, 28)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DlgRev"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MSG1650"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents EdtModif As System.Windows.Forms.TextBox
	Public WithEvents EdtInd As System.Windows.Forms.TextBox
	Public WithEvents EdtDate As System.Windows.Forms.TextBox
	Public WithEvents EdtDrawn As System.Windows.Forms.TextBox
	Public WithEvents EdtChecked As System.Windows.Forms.TextBox
	Public WithEvents EdtApproved As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents lstModif As System.Windows.Forms.ListView
	Friend WithEvents hInd As System.Windows.Forms.ColumnHeader
	Friend WithEvents hDate As System.Windows.Forms.ColumnHeader
	Friend WithEvents hModif As System.Windows.Forms.ColumnHeader

#End Region
End Class
