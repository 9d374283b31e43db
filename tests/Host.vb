Imports System.IO
Imports System.Reflection
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

' What a user does in the host: types commands and prompt answers, fills the dialogs that open.
Public Module Host

    Private cmds As Dictionary(Of String, MethodInfo)

    ' Runs a command as the host does: looked up by its CommandMethod name in the loaded plug-in.
    Public Sub Cmd(ByVal name As String, ParamArray answers As String())
        If cmds Is Nothing Then cmds = AcadHost.Program.Commands(GetType(Macros).Assembly)
        AcadApp.Input = New StringReader(String.Join(vbLf, answers) & vbLf)
        AcadHost.Program.Run(cmds(name))
    End Sub

    ' A new, empty drawing made active, with the plug-in initialised as at AutoCAD's start.
    Public Function NewDrawing() As AcadDocument
        AcadApp.DocumentManager.Add("")
        Cmd("CNC_Init")
        Return ThisDrawing
    End Function

    ' Fills the next dialog of type T when it shows, as the user would.
    Public Sub WhenShown(Of T As Form)(ByVal fill As Action(Of T))
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                If f Is Nothing OrElse Not f.Visible Then Return
                RemoveHandler Application.Idle, h
                fill(f)
            End Sub
        AddHandler Application.Idle, h
    End Sub

    Public Function MenuItem(ByVal tag As String) As AcadPopupMenuItem
        Return GetMenuItem(CanCADmg.Menus.Item(0), tag)
    End Function

End Module
