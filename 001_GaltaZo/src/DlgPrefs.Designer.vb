<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DlgPrefs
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
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.TabCtrl = New System.Windows.Forms.TabControl()
        Me.GEN = New System.Windows.Forms.TabPage()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.edtScale = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.chkTB2 = New System.Windows.Forms.CheckBox()
        Me.chkTB3 = New System.Windows.Forms.CheckBox()
        Me.chkTB1 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LANG = New System.Windows.Forms.TabPage()
        Me.listLang = New System.Windows.Forms.ListView()
        Me.hSel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.hLang = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabCtrl.SuspendLayout()
        Me.GEN.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.LANG.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOK.Location = New System.Drawing.Point(184, 232)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(264, 232)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "MSG201"
        Me.BtnCancel.UseVisualStyleBackColor = False
        '
        'TabCtrl
        '
        Me.TabCtrl.Controls.Add(Me.GEN)
        Me.TabCtrl.Controls.Add(Me.LANG)
        Me.TabCtrl.Location = New System.Drawing.Point(12, 12)
        Me.TabCtrl.Name = "TabCtrl"
        Me.TabCtrl.SelectedIndex = 0
        Me.TabCtrl.Size = New System.Drawing.Size(324, 205)
        Me.TabCtrl.TabIndex = 2
        '
        'GEN
        '
        Me.GEN.BackColor = System.Drawing.SystemColors.Control
        Me.GEN.Controls.Add(Me.Frame2)
        Me.GEN.Controls.Add(Me.Frame1)
        Me.GEN.Location = New System.Drawing.Point(4, 22)
        Me.GEN.Name = "GEN"
        Me.GEN.Padding = New System.Windows.Forms.Padding(3)
        Me.GEN.Size = New System.Drawing.Size(316, 179)
        Me.GEN.TabIndex = 0
        Me.GEN.Text = "MSG420"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.edtScale)
        Me.Frame2.Controls.Add(Me.Label4)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(5, 111)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(308, 56)
        Me.Frame2.TabIndex = 1
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG430"
        '
        'edtScale
        '
        Me.edtScale.AcceptsReturn = True
        Me.edtScale.BackColor = System.Drawing.SystemColors.Window
        Me.edtScale.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtScale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtScale.Location = New System.Drawing.Point(190, 22)
        Me.edtScale.MaxLength = 4
        Me.edtScale.Name = "edtScale"
        Me.edtScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtScale.Size = New System.Drawing.Size(62, 21)
        Me.edtScale.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(23, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(161, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "MSG431"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.chkTB2)
        Me.Frame1.Controls.Add(Me.chkTB3)
        Me.Frame1.Controls.Add(Me.chkTB1)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(5, 6)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(308, 98)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG421"
        '
        'chkTB2
        '
        Me.chkTB2.BackColor = System.Drawing.SystemColors.Control
        Me.chkTB2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTB2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTB2.Location = New System.Drawing.Point(16, 43)
        Me.chkTB2.Name = "chkTB2"
        Me.chkTB2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTB2.Size = New System.Drawing.Size(212, 21)
        Me.chkTB2.TabIndex = 2
        Me.chkTB2.Text = "MSG423"
        Me.chkTB2.UseVisualStyleBackColor = False
        '
        'chkTB3
        '
        Me.chkTB3.BackColor = System.Drawing.SystemColors.Control
        Me.chkTB3.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTB3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTB3.Location = New System.Drawing.Point(16, 64)
        Me.chkTB3.Name = "chkTB3"
        Me.chkTB3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTB3.Size = New System.Drawing.Size(212, 21)
        Me.chkTB3.TabIndex = 4
        Me.chkTB3.Text = "MSG424"
        Me.chkTB3.UseVisualStyleBackColor = False
        '
        'chkTB1
        '
        Me.chkTB1.BackColor = System.Drawing.SystemColors.Control
        Me.chkTB1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTB1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTB1.Location = New System.Drawing.Point(16, 22)
        Me.chkTB1.Name = "chkTB1"
        Me.chkTB1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTB1.Size = New System.Drawing.Size(212, 21)
        Me.chkTB1.TabIndex = 0
        Me.chkTB1.Text = "MSG422"
        Me.chkTB1.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(234, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(71, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "GaltaZo I"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(234, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(71, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "GaltaZo II"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(234, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(71, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "GaltaZo III"
        '
        'LANG
        '
        Me.LANG.BackColor = System.Drawing.SystemColors.Control
        Me.LANG.Controls.Add(Me.listLang)
        Me.LANG.Location = New System.Drawing.Point(4, 22)
        Me.LANG.Name = "LANG"
        Me.LANG.Padding = New System.Windows.Forms.Padding(3)
        Me.LANG.Size = New System.Drawing.Size(316, 179)
        Me.LANG.TabIndex = 1
        Me.LANG.Text = "MSG410"
        '
        'listLang
        '
        Me.listLang.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hSel, Me.hLang})
        Me.listLang.FullRowSelect = True
        Me.listLang.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.listLang.HideSelection = False
        Me.listLang.Location = New System.Drawing.Point(62, 22)
        Me.listLang.MultiSelect = False
        Me.listLang.Name = "listLang"
        Me.listLang.Size = New System.Drawing.Size(192, 134)
        Me.listLang.TabIndex = 14
        Me.listLang.UseCompatibleStateImageBehavior = False
        Me.listLang.View = System.Windows.Forms.View.Details
        '
        'hSel
        '
        Me.hSel.Text = ""
        Me.hSel.Width = 20
        '
        'hLang
        '
        Me.hLang.Text = ""
        Me.hLang.Width = 160
        '
        'DlgPrefs
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(347, 270)
        Me.Controls.Add(Me.TabCtrl)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnCancel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgPrefs"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG400"
        Me.TabCtrl.ResumeLayout(False)
        Me.GEN.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.LANG.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabCtrl As System.Windows.Forms.TabControl
    Friend WithEvents GEN As System.Windows.Forms.TabPage
    Friend WithEvents LANG As System.Windows.Forms.TabPage
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents edtScale As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents chkTB2 As System.Windows.Forms.CheckBox
    Public WithEvents chkTB3 As System.Windows.Forms.CheckBox
    Public WithEvents chkTB1 As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents listLang As System.Windows.Forms.ListView
    Friend WithEvents hSel As System.Windows.Forms.ColumnHeader
    Friend WithEvents hLang As System.Windows.Forms.ColumnHeader
#End Region
End Class
