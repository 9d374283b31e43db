' Registers the add-in's AutoCAD commands, most of which run Init, return early when IsDisabled
' reports their feature key, and then open a modal dialog. Commands and dialogs talk only through
' the shared DlgVar and DlgRet values. A command may seed DlgVar before showing a dialog, and when
' the dialog leaves DlgRet at 1 the command hands DlgVar to the matching insert or generate
' routine.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

Public Module Macros

    <CommandMethod("CNC_Init")> _
    Public Sub CNC_Init()
        ' The first call only sets bInit. Later calls read the drawing's USERS1 variable and pass
        ' it to Init. It is replaced by Nothing unless it is empty, or starts with "CNC" and has
        ' "-" as its sixth character, so "CNC12-A" passes and "ABC" does not.
        If bInit Then
            Dim sInit As Object = Application.AcadApplication.ActiveDocument.GetVariable("USERS1")
            If sInit Is Nothing Then sInit = ""
            If sInit <> "" And (Left(sInit, 3) <> "CNC" Or Mid(sInit, 6, 1) <> "-") Then sInit = Nothing
            Init(sInit)
        Else
            bInit = True
        End If
    End Sub

    <CommandMethod("CNC_Run")> _
    Public Sub CNC_Run()
        Init(Nothing)
        Const s As String = "NewRun"
        If IsDisabled(s) Then Exit Sub
        ' Cleared so the dialog does not see a value left by an earlier command.
        DlgVar = ""
        Application.ShowModalDialog(New DlgNewRun())
        If DlgRet = 1 Then SetRun(DlgVar)
    End Sub

    <CommandMethod("CNC_Runs")> _
    Public Sub CNC_Runs()
        Init(Nothing)
        Const s As String = "AllRuns"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgRuns())
    End Sub

    <CommandMethod("CNC_Label")> _
    Public Sub CNC_Label()
        Init(Nothing)
        Const s As String = "RunLabel"
        If IsDisabled(s) Then Exit Sub
        InsertRunLabel(Run.CurrentRun(0))
    End Sub

    <CommandMethod("CNC_Import")> _
    Public Sub CNC_Import()
        Dim C As New DlgImport()
        Init(Nothing)
        DlgVar = Nothing
        Application.ShowModalDialog(C)
        If DlgRet = 1 Then
            ImportDevs(DlgVar)
            ' The same dialog instance is shown again with a pair made of its first result and
            ' KVar.
            DlgVar = New Object() {DlgVar, KVar}
            Application.ShowModalDialog(C)
        End If
    End Sub

    <CommandMethod("CNC_Alim")> _
    Public Sub CNC_Alim()
        Init(Nothing)
        Const s As String = "Alim"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgAlim())
        ' DlgRet 1 means the dialog was confirmed. The straight, elbow, tap-off and accessory
        ' commands below follow the same pattern.
        If DlgRet = 1 Then InsertDev(DlgVar)
    End Sub

    <CommandMethod("CNC_Straight")> _
    Public Sub CNC_Straight()
        Init(Nothing)
        Const s As String = "Straight"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgStraight())
        If DlgRet = 1 Then InsertDev(DlgVar)
    End Sub

    <CommandMethod("CNC_Elbow")> _
    Public Sub CNC_Elbow()
        Init(Nothing)
        Const s As String = "DirChg"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgDirChg())
        If DlgRet = 1 Then InsertDev(DlgVar)
    End Sub

    <CommandMethod("CNC_TapOff")> _
    Public Sub CNC_TapOff()
        Init(Nothing)
        Const s As String = "TapOff"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgTapOff())
        If DlgRet = 1 Then InsertDev(DlgVar)
    End Sub

    <CommandMethod("CNC_Acc")> _
    Public Sub CNC_Acc()
        Init(Nothing)
        Const s As String = "Acc"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgAcc())
        If DlgRet = 1 Then InsertDev(DlgVar)
    End Sub

    ''' <summary>
    ''' Users type the attribute string, CNC_WizardH, not the method name; the same holds for
    ''' CNC_WizardV.
    ''' </summary>
    <CommandMethod("CNC_WizardH")> _
    Public Sub CNC_Line()
        Init(Nothing)
        Const s As String = "Line"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgWizard1())
    End Sub

    <CommandMethod("CNC_WizardV")> _
     Public Sub CNC_Rising()
        Init(Nothing)
        Const s As String = "Rising"
        If IsDisabled(s) Then Exit Sub
        ' The instance is kept so InsertRising can run on it after the modal dialog closes.
        Dim C As New DlgWizard2()
        Application.ShowModalDialog(C)
        If DlgRet = 1 Then C.InsertRising()
    End Sub

    <CommandMethod("CNC_Prop")> _
     Public Sub CNC_Prop()
        Init(Nothing)
        Const s As String = "Prop"
        If IsDisabled(s) Then Exit Sub
        EditProp(0)
    End Sub

    <CommandMethod("CNC_Cart")> _
     Public Sub CNC_Cart()
        Init(Nothing)
        Const s As String = "NewCart"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgSetup())
    End Sub

    <CommandMethod("CNC_EditCart")> _
     Public Sub CNC_EditCart()
        Init(Nothing)
        Const s As String = "EditCart"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgStamp())
    End Sub

    <CommandMethod("CNC_BOM")> _
     Public Sub CNC_BOM()
        Init(Nothing)
        Const s As String = "NewBOM"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgBOM())
    End Sub

    <CommandMethod("CNC_EditBOM")> _
     Public Sub CNC_EditBOM()
        Init(Nothing)
        Const s As String = "EditBOM"
        If IsDisabled(s) Then Exit Sub
        EditBOM(0)
    End Sub

    <CommandMethod("CNC_Labels")> _
    Public Sub CNC_Labels()
        Init(Nothing)
        ' DlgVar selects the mode of the shared DlgDevLabel dialog: 0 here and 1 in CNC_Supp. It
        ' is set before the dialog opens, and on confirmation its first three elements go to
        ' GenDevLabel.
        DlgVar = 0
        Const s As String = "DevLabel"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgDevLabel())
        If DlgRet = 1 Then GenDevLabel(DlgVar(0), DlgVar(1), DlgVar(2))
    End Sub

    <CommandMethod("CNC_Supp")> _
    Public Sub CNC_Supp()
        Init(Nothing)
        DlgVar = 1
        Const s As String = "Supp"
        If IsDisabled(s) Then Exit Sub
        Application.ShowModalDialog(New DlgDevLabel())
        If DlgRet = 1 Then GenSupp(DlgVar(0), DlgVar(1), DlgVar(2))
    End Sub

    <CommandMethod("CNC_Param")> _
    Public Sub CNC_Param()
        Init(Nothing)
        Preferences(0)
    End Sub

    Public Sub Preferences(tab As Integer)
        Dim C As New DlgPrefs()
        ' Any error while selecting the tab is ignored, so the dialog still opens.
        On Error Resume Next
        C.TabCtrl.SelectedIndex = tab
        On Error GoTo 0
        Application.ShowModalDialog(C)
    End Sub

    <CommandMethod("CNC_About")> _
    Public Sub CNC_About()
        Init(Nothing)
        ' A new dialog is built on each pass, so its Load handler translates it again. The loop
        ' repeats while DlgAbout reports 4.
        Do
            Application.ShowModalDialog(New DlgAbout())
        Loop Until DlgRet <> 4
    End Sub

    <CommandMethod("CNC_Help1")> _
    Public Sub CNC_Help1()
        Init(Nothing)
        Hlp("INDEX")
    End Sub

    <CommandMethod("CNC_Help2")> _
    Public Sub CNC_Help2()
        Init(Nothing)
        Hlp("DIDAC")
    End Sub

    Private Sub Hlp(topic As String)
        ' The help file name comes from message 15 of the language table, so each topic maps to a
        ' page named topic plus ".htm". Help errors are swallowed.
        Dim s As String = CanCADdir & Language.GetMsg(15)
        On Error Resume Next
        If topic IsNot Nothing Then
            Help.ShowHelp(Nothing, s, HelpNavigator.Topic, topic & ".htm")
        Else
            Help.ShowHelp(Nothing, s)
        End If
        On Error GoTo 0
    End Sub

    <CommandMethod("CNC_ViewSO")>
    Public Sub CNC_ViewSO()
        Init(Nothing)
        ' The "._" prefix runs the built-in command under its English name, and the trailing space
        ' ends the input. The view looks from the -X, -Y side, slightly above the XY plane.
        ThisDrawing.SendCommand("._vpoint -0.7,-0.7,0.3 ")
    End Sub

End Module
