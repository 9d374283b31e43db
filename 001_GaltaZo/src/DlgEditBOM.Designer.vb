<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DlgEditBOM
#Region "Code généré par le Concepteur Windows Form "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form remplace la méthode Dispose pour nettoyer la liste des composants.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents EdtPos As System.Windows.Forms.TextBox
	Public WithEvents EdtRef As System.Windows.Forms.TextBox
	Public WithEvents EdtDim As System.Windows.Forms.TextBox
	Public WithEvents EdtCom As System.Windows.Forms.TextBox
	Public WithEvents EdtQty As System.Windows.Forms.TextBox
	Public WithEvents BtnMove As System.Windows.Forms.Button
	Public WithEvents TxtPos As System.Windows.Forms.Label
	Public WithEvents TxtRef As System.Windows.Forms.Label
	Public WithEvents TxtDim As System.Windows.Forms.Label
	Public WithEvents TxtCom As System.Windows.Forms.Label
	Public WithEvents TxtQty As System.Windows.Forms.Label
	'NOTE: la procédure suivante est requise par le Concepteur Windows Form
	'Elle peut être modifiée à l'aide du Concepteur Windows Form.
	'Ne la modifiez pas à l'aide de l'éditeur de code.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.EdtPos = New System.Windows.Forms.TextBox
        Me.EdtRef = New System.Windows.Forms.TextBox
        Me.EdtDim = New System.Windows.Forms.TextBox
        Me.EdtCom = New System.Windows.Forms.TextBox
        Me.EdtQty = New System.Windows.Forms.TextBox
        Me.BtnMove = New System.Windows.Forms.Button
        Me.TxtPos = New System.Windows.Forms.Label
        Me.TxtRef = New System.Windows.Forms.Label
        Me.TxtDim = New System.Windows.Forms.Label
        Me.TxtCom = New System.Windows.Forms.Label
        Me.TxtQty = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(294, 119)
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
        Me.BtnOK.Location = New System.Drawing.Point(294, 84)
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
        Me.EdtPos.BackColor = System.Drawing.SystemColors.Window
        Me.EdtPos.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtPos.Enabled = False
        Me.EdtPos.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtPos.Location = New System.Drawing.Point(98, 14)
        Me.EdtPos.MaxLength = 20
        Me.EdtPos.Name = "EdtPos"
        Me.EdtPos.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtPos.Size = New System.Drawing.Size(127, 21)
        Me.EdtPos.TabIndex = 3
        '
        'EdtRef
        '
        Me.EdtRef.AcceptsReturn = True
        Me.EdtRef.BackColor = System.Drawing.SystemColors.Window
        Me.EdtRef.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtRef.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtRef.Location = New System.Drawing.Point(98, 70)
        Me.EdtRef.MaxLength = 20
        Me.EdtRef.Name = "EdtRef"
        Me.EdtRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtRef.Size = New System.Drawing.Size(127, 21)
        Me.EdtRef.TabIndex = 7
        '
        'EdtDim
        '
        Me.EdtDim.AcceptsReturn = True
        Me.EdtDim.BackColor = System.Drawing.SystemColors.Window
        Me.EdtDim.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtDim.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtDim.Location = New System.Drawing.Point(98, 98)
        Me.EdtDim.MaxLength = 25
        Me.EdtDim.Name = "EdtDim"
        Me.EdtDim.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtDim.Size = New System.Drawing.Size(175, 21)
        Me.EdtDim.TabIndex = 9
        '
        'EdtCom
        '
        Me.EdtCom.AcceptsReturn = True
        Me.EdtCom.BackColor = System.Drawing.SystemColors.Window
        Me.EdtCom.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtCom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtCom.Location = New System.Drawing.Point(98, 126)
        Me.EdtCom.MaxLength = 25
        Me.EdtCom.Name = "EdtCom"
        Me.EdtCom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtCom.Size = New System.Drawing.Size(175, 21)
        Me.EdtCom.TabIndex = 11
        '
        'EdtQty
        '
        Me.EdtQty.AcceptsReturn = True
        Me.EdtQty.BackColor = System.Drawing.SystemColors.Window
        Me.EdtQty.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtQty.Enabled = False
        Me.EdtQty.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtQty.Location = New System.Drawing.Point(98, 42)
        Me.EdtQty.MaxLength = 6
        Me.EdtQty.Name = "EdtQty"
        Me.EdtQty.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtQty.Size = New System.Drawing.Size(57, 21)
        Me.EdtQty.TabIndex = 5
        '
        'BtnMove
        '
        Me.BtnMove.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMove.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnMove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnMove.Location = New System.Drawing.Point(256, 12)
        Me.BtnMove.Name = "BtnMove"
        Me.BtnMove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnMove.Size = New System.Drawing.Size(92, 27)
        Me.BtnMove.TabIndex = 12
        Me.BtnMove.Text = "MSG1751"
        Me.BtnMove.UseVisualStyleBackColor = False
        '
        'TxtPos
        '
        Me.TxtPos.BackColor = System.Drawing.SystemColors.Control
        Me.TxtPos.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtPos.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtPos.Location = New System.Drawing.Point(14, 19)
        Me.TxtPos.Name = "TxtPos"
        Me.TxtPos.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtPos.Size = New System.Drawing.Size(80, 16)
        Me.TxtPos.TabIndex = 2
        Me.TxtPos.Text = "MSG1720"
        '
        'TxtRef
        '
        Me.TxtRef.BackColor = System.Drawing.SystemColors.Control
        Me.TxtRef.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtRef.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtRef.Location = New System.Drawing.Point(14, 75)
        Me.TxtRef.Name = "TxtRef"
        Me.TxtRef.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtRef.Size = New System.Drawing.Size(80, 16)
        Me.TxtRef.TabIndex = 6
        Me.TxtRef.Text = "MSG1722"
        '
        'TxtDim
        '
        Me.TxtDim.BackColor = System.Drawing.SystemColors.Control
        Me.TxtDim.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtDim.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtDim.Location = New System.Drawing.Point(14, 103)
        Me.TxtDim.Name = "TxtDim"
        Me.TxtDim.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtDim.Size = New System.Drawing.Size(80, 16)
        Me.TxtDim.TabIndex = 8
        Me.TxtDim.Text = "MSG1723"
        '
        'TxtCom
        '
        Me.TxtCom.BackColor = System.Drawing.SystemColors.Control
        Me.TxtCom.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtCom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtCom.Location = New System.Drawing.Point(14, 131)
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtCom.Size = New System.Drawing.Size(80, 16)
        Me.TxtCom.TabIndex = 10
        Me.TxtCom.Text = "MSG1724"
        '
        'TxtQty
        '
        Me.TxtQty.BackColor = System.Drawing.SystemColors.Control
        Me.TxtQty.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtQty.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtQty.Location = New System.Drawing.Point(14, 47)
        Me.TxtQty.Name = "TxtQty"
        Me.TxtQty.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtQty.Size = New System.Drawing.Size(80, 16)
        Me.TxtQty.TabIndex = 4
        Me.TxtQty.Text = "MSG1721"
        '
        'DlgEditBOM
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(377, 161)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.EdtPos)
        Me.Controls.Add(Me.EdtRef)
        Me.Controls.Add(Me.EdtDim)
        Me.Controls.Add(Me.EdtCom)
        Me.Controls.Add(Me.EdtQty)
        Me.Controls.Add(Me.BtnMove)
        Me.Controls.Add(Me.TxtPos)
        Me.Controls.Add(Me.TxtRef)
        Me.Controls.Add(Me.TxtDim)
        Me.Controls.Add(Me.TxtCom)
        Me.Controls.Add(Me.TxtQty)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgEditBOM"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG1750"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
