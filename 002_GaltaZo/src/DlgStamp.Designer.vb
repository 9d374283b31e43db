Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgStamp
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
	Public WithEvents EdtF1 As System.Windows.Forms.TextBox
	Public WithEvents EdtP1 As System.Windows.Forms.TextBox
	Public WithEvents EdtP2 As System.Windows.Forms.TextBox
	Public WithEvents EdtF2 As System.Windows.Forms.TextBox
	Public WithEvents EdtP3 As System.Windows.Forms.TextBox
	Public WithEvents EdtF3 As System.Windows.Forms.TextBox
	Public WithEvents EdtP4 As System.Windows.Forms.TextBox
	Public WithEvents EdtF4 As System.Windows.Forms.TextBox
	Public WithEvents EdtP5 As System.Windows.Forms.TextBox
	Public WithEvents EdtF5 As System.Windows.Forms.TextBox
	Public WithEvents CbScale As System.Windows.Forms.ComboBox
    Public WithEvents EdtDept As System.Windows.Forms.TextBox
    Public WithEvents EdtCode As System.Windows.Forms.TextBox
    Public WithEvents EdtDoc As System.Windows.Forms.TextBox
    Public WithEvents EdtProject As System.Windows.Forms.TextBox
    Public WithEvents EdtVar As System.Windows.Forms.TextBox
    Public WithEvents EdtNb As System.Windows.Forms.TextBox
    Public WithEvents EdtNum As System.Windows.Forms.TextBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents EdtInd As System.Windows.Forms.TextBox
    Public WithEvents EdtModif As System.Windows.Forms.TextBox
    Public WithEvents BtnRev As System.Windows.Forms.Button
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents TxtLayout As System.Windows.Forms.Label
    Friend WithEvents SpinLayout As System.Windows.Forms.VScrollBar
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.EdtF1 = New System.Windows.Forms.TextBox
        Me.EdtP1 = New System.Windows.Forms.TextBox
        Me.EdtP2 = New System.Windows.Forms.TextBox
        Me.EdtF2 = New System.Windows.Forms.TextBox
        Me.EdtP3 = New System.Windows.Forms.TextBox
        Me.EdtF3 = New System.Windows.Forms.TextBox
        Me.EdtP4 = New System.Windows.Forms.TextBox
        Me.EdtF4 = New System.Windows.Forms.TextBox
        Me.EdtP5 = New System.Windows.Forms.TextBox
        Me.EdtF5 = New System.Windows.Forms.TextBox
        Me.CbScale = New System.Windows.Forms.ComboBox
        Me.EdtDept = New System.Windows.Forms.TextBox
        Me.EdtCode = New System.Windows.Forms.TextBox
        Me.EdtDoc = New System.Windows.Forms.TextBox
        Me.EdtProject = New System.Windows.Forms.TextBox
        Me.EdtVar = New System.Windows.Forms.TextBox
        Me.EdtNb = New System.Windows.Forms.TextBox
        Me.EdtNum = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.EdtInd = New System.Windows.Forms.TextBox
        Me.EdtModif = New System.Windows.Forms.TextBox
        Me.BtnRev = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.TxtLayout = New System.Windows.Forms.Label
        Me.SpinLayout = New System.Windows.Forms.VScrollBar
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
        Me.BtnCancel.Location = New System.Drawing.Point(339, 315)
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
        Me.BtnOK.Location = New System.Drawing.Point(259, 315)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.EdtF1)
        Me.Frame1.Controls.Add(Me.EdtP1)
        Me.Frame1.Controls.Add(Me.EdtP2)
        Me.Frame1.Controls.Add(Me.EdtF2)
        Me.Frame1.Controls.Add(Me.EdtP3)
        Me.Frame1.Controls.Add(Me.EdtF3)
        Me.Frame1.Controls.Add(Me.EdtP4)
        Me.Frame1.Controls.Add(Me.EdtF4)
        Me.Frame1.Controls.Add(Me.EdtP5)
        Me.Frame1.Controls.Add(Me.EdtF5)
        Me.Frame1.Controls.Add(Me.CbScale)
        Me.Frame1.Controls.Add(Me.EdtDept)
        Me.Frame1.Controls.Add(Me.EdtCode)
        Me.Frame1.Controls.Add(Me.EdtDoc)
        Me.Frame1.Controls.Add(Me.EdtProject)
        Me.Frame1.Controls.Add(Me.EdtVar)
        Me.Frame1.Controls.Add(Me.EdtNb)
        Me.Frame1.Controls.Add(Me.EdtNum)
        Me.Frame1.Controls.Add(Me.Label5)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label6)
        Me.Frame1.Controls.Add(Me.Label7)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(7, 7)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(406, 238)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG1610"
        '
        'EdtF1
        '
        Me.EdtF1.AcceptsReturn = True
        Me.EdtF1.BackColor = System.Drawing.SystemColors.Window
        Me.EdtF1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtF1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtF1.Location = New System.Drawing.Point(16, 57)
        Me.EdtF1.MaxLength = 25
        Me.EdtF1.Name = "EdtF1"
        Me.EdtF1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtF1.Size = New System.Drawing.Size(189, 21)
        Me.EdtF1.TabIndex = 6
        Me.EdtF1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtP1
        '
        Me.EdtP1.AcceptsReturn = True
        Me.EdtP1.BackColor = System.Drawing.SystemColors.Window
        Me.EdtP1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtP1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtP1.Location = New System.Drawing.Point(205, 57)
        Me.EdtP1.MaxLength = 25
        Me.EdtP1.Name = "EdtP1"
        Me.EdtP1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtP1.Size = New System.Drawing.Size(189, 21)
        Me.EdtP1.TabIndex = 11
        Me.EdtP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtP2
        '
        Me.EdtP2.AcceptsReturn = True
        Me.EdtP2.BackColor = System.Drawing.SystemColors.Window
        Me.EdtP2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtP2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtP2.Location = New System.Drawing.Point(205, 78)
        Me.EdtP2.MaxLength = 25
        Me.EdtP2.Name = "EdtP2"
        Me.EdtP2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtP2.Size = New System.Drawing.Size(189, 21)
        Me.EdtP2.TabIndex = 12
        Me.EdtP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtF2
        '
        Me.EdtF2.AcceptsReturn = True
        Me.EdtF2.BackColor = System.Drawing.SystemColors.Window
        Me.EdtF2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtF2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtF2.Location = New System.Drawing.Point(16, 78)
        Me.EdtF2.MaxLength = 25
        Me.EdtF2.Name = "EdtF2"
        Me.EdtF2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtF2.Size = New System.Drawing.Size(189, 21)
        Me.EdtF2.TabIndex = 7
        Me.EdtF2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtP3
        '
        Me.EdtP3.AcceptsReturn = True
        Me.EdtP3.BackColor = System.Drawing.SystemColors.Window
        Me.EdtP3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtP3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtP3.Location = New System.Drawing.Point(205, 99)
        Me.EdtP3.MaxLength = 25
        Me.EdtP3.Name = "EdtP3"
        Me.EdtP3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtP3.Size = New System.Drawing.Size(189, 21)
        Me.EdtP3.TabIndex = 13
        Me.EdtP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtF3
        '
        Me.EdtF3.AcceptsReturn = True
        Me.EdtF3.BackColor = System.Drawing.SystemColors.Window
        Me.EdtF3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtF3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtF3.Location = New System.Drawing.Point(16, 99)
        Me.EdtF3.MaxLength = 25
        Me.EdtF3.Name = "EdtF3"
        Me.EdtF3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtF3.Size = New System.Drawing.Size(189, 21)
        Me.EdtF3.TabIndex = 8
        Me.EdtF3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtP4
        '
        Me.EdtP4.AcceptsReturn = True
        Me.EdtP4.BackColor = System.Drawing.SystemColors.Window
        Me.EdtP4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtP4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtP4.Location = New System.Drawing.Point(205, 120)
        Me.EdtP4.MaxLength = 25
        Me.EdtP4.Name = "EdtP4"
        Me.EdtP4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtP4.Size = New System.Drawing.Size(189, 21)
        Me.EdtP4.TabIndex = 14
        Me.EdtP4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtF4
        '
        Me.EdtF4.AcceptsReturn = True
        Me.EdtF4.BackColor = System.Drawing.SystemColors.Window
        Me.EdtF4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtF4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtF4.Location = New System.Drawing.Point(16, 120)
        Me.EdtF4.MaxLength = 25
        Me.EdtF4.Name = "EdtF4"
        Me.EdtF4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtF4.Size = New System.Drawing.Size(189, 21)
        Me.EdtF4.TabIndex = 9
        Me.EdtF4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtP5
        '
        Me.EdtP5.AcceptsReturn = True
        Me.EdtP5.BackColor = System.Drawing.SystemColors.Window
        Me.EdtP5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtP5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtP5.Location = New System.Drawing.Point(205, 141)
        Me.EdtP5.MaxLength = 25
        Me.EdtP5.Name = "EdtP5"
        Me.EdtP5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtP5.Size = New System.Drawing.Size(189, 21)
        Me.EdtP5.TabIndex = 15
        Me.EdtP5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'EdtF5
        '
        Me.EdtF5.AcceptsReturn = True
        Me.EdtF5.BackColor = System.Drawing.SystemColors.Window
        Me.EdtF5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtF5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtF5.Location = New System.Drawing.Point(16, 141)
        Me.EdtF5.MaxLength = 25
        Me.EdtF5.Name = "EdtF5"
        Me.EdtF5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtF5.Size = New System.Drawing.Size(189, 21)
        Me.EdtF5.TabIndex = 10
        Me.EdtF5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'CbScale
        '
        Me.CbScale.BackColor = System.Drawing.SystemColors.Window
        Me.CbScale.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbScale.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbScale.Location = New System.Drawing.Point(296, 22)
        Me.CbScale.Name = "CbScale"
        Me.CbScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbScale.Size = New System.Drawing.Size(98, 21)
        Me.CbScale.TabIndex = 5
        '
        'EdtDept
        '
        Me.EdtDept.AcceptsReturn = True
        Me.EdtDept.BackColor = System.Drawing.SystemColors.Window
        Me.EdtDept.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtDept.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtDept.Location = New System.Drawing.Point(100, 176)
        Me.EdtDept.MaxLength = 15
        Me.EdtDept.Name = "EdtDept"
        Me.EdtDept.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtDept.Size = New System.Drawing.Size(99, 21)
        Me.EdtDept.TabIndex = 17
        '
        'EdtCode
        '
        Me.EdtCode.AcceptsReturn = True
        Me.EdtCode.BackColor = System.Drawing.SystemColors.Window
        Me.EdtCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtCode.Location = New System.Drawing.Point(296, 176)
        Me.EdtCode.MaxLength = 15
        Me.EdtCode.Name = "EdtCode"
        Me.EdtCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtCode.Size = New System.Drawing.Size(98, 21)
        Me.EdtCode.TabIndex = 19
        '
        'EdtDoc
        '
        Me.EdtDoc.AcceptsReturn = True
        Me.EdtDoc.BackColor = System.Drawing.SystemColors.Window
        Me.EdtDoc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtDoc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtDoc.Location = New System.Drawing.Point(296, 204)
        Me.EdtDoc.MaxLength = 8
        Me.EdtDoc.Name = "EdtDoc"
        Me.EdtDoc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtDoc.Size = New System.Drawing.Size(71, 21)
        Me.EdtDoc.TabIndex = 23
        Me.EdtDoc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EdtProject
        '
        Me.EdtProject.AcceptsReturn = True
        Me.EdtProject.BackColor = System.Drawing.SystemColors.Window
        Me.EdtProject.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtProject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtProject.Location = New System.Drawing.Point(100, 204)
        Me.EdtProject.MaxLength = 15
        Me.EdtProject.Name = "EdtProject"
        Me.EdtProject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtProject.Size = New System.Drawing.Size(99, 21)
        Me.EdtProject.TabIndex = 21
        '
        'EdtVar
        '
        Me.EdtVar.AcceptsReturn = True
        Me.EdtVar.BackColor = System.Drawing.SystemColors.Window
        Me.EdtVar.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtVar.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtVar.Location = New System.Drawing.Point(366, 204)
        Me.EdtVar.MaxLength = 2
        Me.EdtVar.Name = "EdtVar"
        Me.EdtVar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtVar.Size = New System.Drawing.Size(29, 21)
        Me.EdtVar.TabIndex = 24
        '
        'EdtNb
        '
        Me.EdtNb.AcceptsReturn = True
        Me.EdtNb.BackColor = System.Drawing.SystemColors.Window
        Me.EdtNb.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtNb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtNb.Location = New System.Drawing.Point(156, 22)
        Me.EdtNb.MaxLength = 3
        Me.EdtNb.Name = "EdtNb"
        Me.EdtNb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtNb.Size = New System.Drawing.Size(35, 21)
        Me.EdtNb.TabIndex = 3
        '
        'EdtNum
        '
        Me.EdtNum.AcceptsReturn = True
        Me.EdtNum.BackColor = System.Drawing.SystemColors.Window
        Me.EdtNum.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtNum.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtNum.Location = New System.Drawing.Point(100, 22)
        Me.EdtNum.MaxLength = 3
        Me.EdtNum.Name = "EdtNum"
        Me.EdtNum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtNum.Size = New System.Drawing.Size(36, 21)
        Me.EdtNum.TabIndex = 1
        Me.EdtNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(212, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(84, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "MSG1615"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(16, 181)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "MSG1611"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(212, 181)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "MSG1612"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(212, 209)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "MSG1614"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 209)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "MSG1613"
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
        Me.Label6.Text = "MSG1617"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(135, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(17, 16)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "/"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.EdtInd)
        Me.Frame2.Controls.Add(Me.EdtModif)
        Me.Frame2.Controls.Add(Me.BtnRev)
        Me.Frame2.Controls.Add(Me.Label8)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(7, 252)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(406, 56)
        Me.Frame2.TabIndex = 3
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG1620"
        '
        'EdtInd
        '
        Me.EdtInd.AcceptsReturn = True
        Me.EdtInd.BackColor = System.Drawing.SystemColors.Control
        Me.EdtInd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtInd.Enabled = False
        Me.EdtInd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtInd.Location = New System.Drawing.Point(72, 22)
        Me.EdtInd.MaxLength = 2
        Me.EdtInd.Name = "EdtInd"
        Me.EdtInd.ReadOnly = True
        Me.EdtInd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtInd.Size = New System.Drawing.Size(28, 21)
        Me.EdtInd.TabIndex = 1
        Me.EdtInd.TabStop = False
        '
        'EdtModif
        '
        Me.EdtModif.AcceptsReturn = True
        Me.EdtModif.BackColor = System.Drawing.SystemColors.Control
        Me.EdtModif.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtModif.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtModif.Location = New System.Drawing.Point(100, 22)
        Me.EdtModif.MaxLength = 0
        Me.EdtModif.Name = "EdtModif"
        Me.EdtModif.ReadOnly = True
        Me.EdtModif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtModif.Size = New System.Drawing.Size(189, 21)
        Me.EdtModif.TabIndex = 2
        Me.EdtModif.TabStop = False
        '
        'BtnRev
        '
        Me.BtnRev.BackColor = System.Drawing.SystemColors.Control
        Me.BtnRev.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnRev.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnRev.Location = New System.Drawing.Point(296, 20)
        Me.BtnRev.Name = "BtnRev"
        Me.BtnRev.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnRev.Size = New System.Drawing.Size(96, 27)
        Me.BtnRev.TabIndex = 3
        Me.BtnRev.Text = "MSG1622"
        Me.BtnRev.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(16, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(56, 16)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "MSG1621"
        '
        'TxtLayout
        '
        Me.TxtLayout.BackColor = System.Drawing.SystemColors.Control
        Me.TxtLayout.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TxtLayout.Cursor = System.Windows.Forms.Cursors.Default
        Me.TxtLayout.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TxtLayout.Location = New System.Drawing.Point(7, 319)
        Me.TxtLayout.Name = "TxtLayout"
        Me.TxtLayout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtLayout.Size = New System.Drawing.Size(196, 21)
        Me.TxtLayout.TabIndex = 4
        '
        'SpinLayout
        '
        Me.SpinLayout.LargeChange = 1
        Me.SpinLayout.Location = New System.Drawing.Point(203, 315)
        Me.SpinLayout.Name = "SpinLayout"
        Me.SpinLayout.Size = New System.Drawing.Size(21, 28)
        Me.SpinLayout.TabIndex = 5
        Me.SpinLayout.Visible = False
        '
        'DlgStamp
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(421, 350)
        Me.Controls.Add(Me.SpinLayout)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.TxtLayout)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgStamp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG1600"
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
