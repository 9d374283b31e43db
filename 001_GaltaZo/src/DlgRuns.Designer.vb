<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgRuns
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents BtnNew As System.Windows.Forms.Button
    Public WithEvents BtnModif As System.Windows.Forms.Button
    Public WithEvents BtnDel As System.Windows.Forms.Button
    Public WithEvents TxtInfo1 As System.Windows.Forms.Label
    Public WithEvents TxtInfo2 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnNew = New System.Windows.Forms.Button
        Me.BtnModif = New System.Windows.Forms.Button
        Me.BtnDel = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.TxtInfo1 = New System.Windows.Forms.Label
        Me.TxtInfo2 = New System.Windows.Forms.Label
        Me.ListRun = New System.Windows.Forms.ListView
        Me.hSel = New System.Windows.Forms.ColumnHeader
        Me.hName = New System.Windows.Forms.ColumnHeader
        Me.hCat = New System.Windows.Forms.ColumnHeader
        Me.hRating = New System.Windows.Forms.ColumnHeader
        Me.hPol = New System.Windows.Forms.ColumnHeader
        Me.hOpt = New System.Windows.Forms.ColumnHeader
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(486, 357)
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
        Me.BtnOK.Location = New System.Drawing.Point(406, 357)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'BtnNew
        '
        Me.BtnNew.BackColor = System.Drawing.SystemColors.Control
        Me.BtnNew.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnNew.Location = New System.Drawing.Point(16, 16)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnNew.Size = New System.Drawing.Size(96, 27)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.Text = "MSG501"
        Me.BtnNew.UseVisualStyleBackColor = False
        '
        'BtnModif
        '
        Me.BtnModif.BackColor = System.Drawing.SystemColors.Control
        Me.BtnModif.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnModif.Enabled = False
        Me.BtnModif.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnModif.Location = New System.Drawing.Point(360, 16)
        Me.BtnModif.Name = "BtnModif"
        Me.BtnModif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnModif.Size = New System.Drawing.Size(96, 27)
        Me.BtnModif.TabIndex = 3
        Me.BtnModif.Text = "MSG502"
        Me.BtnModif.UseVisualStyleBackColor = False
        '
        'BtnDel
        '
        Me.BtnDel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnDel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnDel.Enabled = False
        Me.BtnDel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnDel.Location = New System.Drawing.Point(464, 16)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnDel.Size = New System.Drawing.Size(96, 27)
        Me.BtnDel.TabIndex = 4
        Me.BtnDel.Text = "MSG503"
        Me.BtnDel.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.TxtInfo1)
        Me.Frame1.Controls.Add(Me.TxtInfo2)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(14, 252)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(546, 91)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG510"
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
        Me.TxtInfo1.TabIndex = 7
        '
        'TxtInfo2
        '
        Me.TxtInfo2.BackColor = System.Drawing.SystemColors.Control
        Me.TxtInfo2.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtInfo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtInfo2.Location = New System.Drawing.Point(135, 15)
        Me.TxtInfo2.Name = "TxtInfo2"
        Me.TxtInfo2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtInfo2.Size = New System.Drawing.Size(406, 70)
        Me.TxtInfo2.TabIndex = 8
        '
        'ListRun
        '
        Me.ListRun.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hSel, Me.hName, Me.hCat, Me.hRating, Me.hPol, Me.hOpt})
        Me.ListRun.FullRowSelect = True
        Me.ListRun.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListRun.HideSelection = False
        Me.ListRun.Location = New System.Drawing.Point(14, 56)
        Me.ListRun.Name = "ListRun"
        Me.ListRun.Size = New System.Drawing.Size(546, 186)
        Me.ListRun.TabIndex = 9
        Me.ListRun.UseCompatibleStateImageBehavior = False
        Me.ListRun.View = System.Windows.Forms.View.Details
        '
        'hSel
        '
        Me.hSel.Text = ""
        Me.hSel.Width = 20
        '
        'hName
        '
        Me.hName.Text = ""
        Me.hName.Width = 200
        '
        'hCat
        '
        Me.hCat.Text = ""
        Me.hCat.Width = 55
        '
        'hRating
        '
        Me.hRating.Text = ""
        Me.hRating.Width = 70
        '
        'hPol
        '
        Me.hPol.Text = ""
        Me.hPol.Width = 130
        '
        'hOpt
        '
        Me.hOpt.Text = ""
        Me.hOpt.Width = 65
        '
        'DlgRuns
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(574, 399)
        Me.Controls.Add(Me.ListRun)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnNew)
        Me.Controls.Add(Me.BtnModif)
        Me.Controls.Add(Me.BtnDel)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgRuns"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG500"
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListRun As System.Windows.Forms.ListView
    Friend WithEvents hSel As System.Windows.Forms.ColumnHeader
    Friend WithEvents hName As System.Windows.Forms.ColumnHeader
    Friend WithEvents hCat As System.Windows.Forms.ColumnHeader
    Friend WithEvents hRating As System.Windows.Forms.ColumnHeader
    Friend WithEvents hOpt As System.Windows.Forms.ColumnHeader
    Friend WithEvents hPol As System.Windows.Forms.ColumnHeader
#End Region 
End Class
