<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents BtnOK As System.Windows.Forms.Button
    Public WithEvents BtnLang As System.Windows.Forms.Button
    Public WithEvents Img As System.Windows.Forms.PictureBox
    Public WithEvents DLL As Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnLang = New System.Windows.Forms.Button()
        Me.Img = New System.Windows.Forms.PictureBox()
        Me.DLL = New System.Windows.Forms.Label()
        Me.Frame1.SuspendLayout()
        CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 88)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(288, 72)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(10, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(144, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "MSG000"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(10, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(256, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "GaltaZo 5.3                                    11-2018"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(10, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(256, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Copyright © 1998-2018   Example Industries"
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOK.Location = New System.Drawing.Point(200, 168)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(96, 27)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'BtnLang
        '
        Me.BtnLang.BackColor = System.Drawing.SystemColors.Control
        Me.BtnLang.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnLang.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnLang.Location = New System.Drawing.Point(8, 168)
        Me.BtnLang.Name = "BtnLang"
        Me.BtnLang.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnLang.Size = New System.Drawing.Size(96, 27)
        Me.BtnLang.TabIndex = 2
        Me.BtnLang.Text = "MSG301"
        Me.BtnLang.UseVisualStyleBackColor = False
        '
        'Img
        '
        Me.Img.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Img.Cursor = System.Windows.Forms.Cursors.Default
        Me.Img.Image = My.Resources.Resources.About
        Me.Img.Location = New System.Drawing.Point(8, 8)
        Me.Img.Name = "Img"
        Me.Img.Size = New System.Drawing.Size(288, 72)
        Me.Img.TabIndex = 3
        Me.Img.TabStop = False
        '
        'DLL
        '
        Me.DLL.BackColor = System.Drawing.SystemColors.Control
        Me.DLL.Cursor = System.Windows.Forms.Cursors.Default
        Me.DLL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DLL.Location = New System.Drawing.Point(15, 13)
        Me.DLL.Name = "DLL"
        Me.DLL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DLL.Size = New System.Drawing.Size(272, 61)
        Me.DLL.TabIndex = 4
        Me.DLL.Visible = False
        '
        'DlgAbout
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(305, 207)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnLang)
        Me.Controls.Add(Me.Img)
        Me.Controls.Add(Me.DLL)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgAbout"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG300"
        Me.Frame1.ResumeLayout(False)
        CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
