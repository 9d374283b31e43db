<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgDevLabel
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents BtnCancel As System.Windows.Forms.Button
    Public WithEvents BtnOK As System.Windows.Forms.Button
    Public WithEvents CbRun As System.Windows.Forms.ComboBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents ChkType As System.Windows.Forms.CheckBox
    Public WithEvents ChkDim As System.Windows.Forms.CheckBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents BtnOption As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.CbRun = New System.Windows.Forms.ComboBox
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.OptDel = New System.Windows.Forms.RadioButton
        Me.OptGenSel = New System.Windows.Forms.RadioButton
        Me.OptGen = New System.Windows.Forms.RadioButton
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.optUCS = New System.Windows.Forms.RadioButton
        Me.optWCS = New System.Windows.Forms.RadioButton
        Me.ChkType = New System.Windows.Forms.CheckBox
        Me.ChkDim = New System.Windows.Forms.CheckBox
        Me.BtnOption = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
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
        Me.BtnCancel.Location = New System.Drawing.Point(272, 168)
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
        Me.BtnOK.Location = New System.Drawing.Point(192, 168)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'CbRun
        '
        Me.CbRun.BackColor = System.Drawing.SystemColors.Window
        Me.CbRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbRun.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbRun.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbRun.Location = New System.Drawing.Point(119, 21)
        Me.CbRun.Name = "CbRun"
        Me.CbRun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbRun.Size = New System.Drawing.Size(231, 21)
        Me.CbRun.TabIndex = 3
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.OptDel)
        Me.Frame1.Controls.Add(Me.OptGenSel)
        Me.Frame1.Controls.Add(Me.OptGen)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(14, 56)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(336, 96)
        Me.Frame1.TabIndex = 4
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG1910"
        '
        'OptDel
        '
        Me.OptDel.Enabled = False
        Me.OptDel.Location = New System.Drawing.Point(24, 63)
        Me.OptDel.Name = "OptDel"
        Me.OptDel.Size = New System.Drawing.Size(234, 21)
        Me.OptDel.TabIndex = 2
        Me.OptDel.TabStop = True
        Me.OptDel.Text = "MSG1913"
        Me.OptDel.UseVisualStyleBackColor = True
        '
        'OptGenSel
        '
        Me.OptGenSel.Enabled = False
        Me.OptGenSel.Location = New System.Drawing.Point(24, 42)
        Me.OptGenSel.Name = "OptGenSel"
        Me.OptGenSel.Size = New System.Drawing.Size(234, 21)
        Me.OptGenSel.TabIndex = 1
        Me.OptGenSel.TabStop = True
        Me.OptGenSel.Text = "MSG1912"
        Me.OptGenSel.UseVisualStyleBackColor = True
        '
        'OptGen
        '
        Me.OptGen.Enabled = False
        Me.OptGen.Location = New System.Drawing.Point(24, 21)
        Me.OptGen.Name = "OptGen"
        Me.OptGen.Size = New System.Drawing.Size(234, 21)
        Me.OptGen.TabIndex = 0
        Me.OptGen.TabStop = True
        Me.OptGen.Text = "MSG1911"
        Me.OptGen.UseVisualStyleBackColor = True
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.optUCS)
        Me.Frame2.Controls.Add(Me.optWCS)
        Me.Frame2.Controls.Add(Me.ChkType)
        Me.Frame2.Controls.Add(Me.ChkDim)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(16, 216)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(336, 64)
        Me.Frame2.TabIndex = 5
        Me.Frame2.TabStop = False
        '
        'optUCS
        '
        Me.optUCS.Location = New System.Drawing.Point(26, 38)
        Me.optUCS.Name = "optUCS"
        Me.optUCS.Size = New System.Drawing.Size(234, 21)
        Me.optUCS.TabIndex = 4
        Me.optUCS.TabStop = True
        Me.optUCS.Text = "MSG1921"
        Me.optUCS.UseVisualStyleBackColor = True
        Me.optUCS.Visible = False
        '
        'optWCS
        '
        Me.optWCS.Location = New System.Drawing.Point(26, 13)
        Me.optWCS.Name = "optWCS"
        Me.optWCS.Size = New System.Drawing.Size(234, 21)
        Me.optWCS.TabIndex = 3
        Me.optWCS.TabStop = True
        Me.optWCS.Text = "MSG1920"
        Me.optWCS.UseVisualStyleBackColor = True
        Me.optWCS.Visible = False
        '
        'ChkType
        '
        Me.ChkType.BackColor = System.Drawing.SystemColors.Control
        Me.ChkType.Checked = True
        Me.ChkType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkType.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkType.Location = New System.Drawing.Point(18, 13)
        Me.ChkType.Name = "ChkType"
        Me.ChkType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkType.Size = New System.Drawing.Size(232, 24)
        Me.ChkType.TabIndex = 0
        Me.ChkType.Text = "MSG1003"
        Me.ChkType.UseVisualStyleBackColor = False
        '
        'ChkDim
        '
        Me.ChkDim.BackColor = System.Drawing.SystemColors.Control
        Me.ChkDim.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkDim.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkDim.Location = New System.Drawing.Point(18, 37)
        Me.ChkDim.Name = "ChkDim"
        Me.ChkDim.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkDim.Size = New System.Drawing.Size(232, 24)
        Me.ChkDim.TabIndex = 1
        Me.ChkDim.Text = "MSG1004"
        Me.ChkDim.UseVisualStyleBackColor = False
        '
        'BtnOption
        '
        Me.BtnOption.Appearance = System.Windows.Forms.Appearance.Button
        Me.BtnOption.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOption.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOption.Location = New System.Drawing.Point(16, 168)
        Me.BtnOption.Name = "BtnOption"
        Me.BtnOption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOption.Size = New System.Drawing.Size(92, 27)
        Me.BtnOption.TabIndex = 6
        Me.BtnOption.Text = "MSG1800"
        Me.BtnOption.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(98, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "MSG1711"
        '
        'DlgDevLabel
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(363, 295)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.CbRun)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.BtnOption)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgDevLabel"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG1900"
        Me.Frame1.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OptDel As System.Windows.Forms.RadioButton
    Friend WithEvents OptGenSel As System.Windows.Forms.RadioButton
    Friend WithEvents OptGen As System.Windows.Forms.RadioButton
    Friend WithEvents optWCS As System.Windows.Forms.RadioButton
    Friend WithEvents optUCS As System.Windows.Forms.RadioButton
    
End Class
