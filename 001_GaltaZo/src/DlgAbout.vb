' Runs the about dialog and reports through the shared DlgRet: 3 while open, 1 after OK, and 4
' after accepted preferences, which makes CNC_About open a new, retranslated dialog.
Imports System.Windows.Forms

Partial Class DlgAbout

    Private Sub DlgAbout_Load(sender As Object, e As EventArgs) Handles Me.Load
        DlgRet = 3
        Language.Translate(Me)
    End Sub

    Private Sub BtnOK_Click(eventSender As Object, eventArgs As EventArgs) Handles BtnOK.Click
        DlgRet = 1
        Me.Close()
    End Sub

    Private Sub BtnLang_Click(eventSender As Object, eventArgs As EventArgs) Handles BtnLang.Click
        ' Opens the preferences dialog on its second tab.
        Macros.Preferences(1)
        If DlgRet = 1 Then
            DlgRet = 4
            Me.Close()
        Else
            DlgRet = 3
        End If
    End Sub

    Private Sub Label1_DoubleClick(sender As Object, e As EventArgs) Handles Label1.DoubleClick
        Img.Visible = Not Img.Visible
        ' DLL is always shown opposite to Img, whatever its state was before.
        DLL.Visible = Not Img.Visible
        If DLL.Text = "" Then DLL.Text = Replace(System.Reflection.Assembly.GetExecutingAssembly.Location, "\", " \")
    End Sub

End Class
