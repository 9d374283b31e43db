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

    ' Fills the next dialog of type T (that isIt accepts) when it shows, as the user would.
    Public Sub WhenShown(Of T As Form)(ByVal fill As Action(Of T), Optional ByVal isIt As Func(Of T, Boolean) = Nothing)
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (isIt Is Nothing OrElse isIt(x)))
                If f Is Nothing Then Return
                RemoveHandler Application.Idle, h
                fill(f)
            End Sub
        AddHandler Application.Idle, h
    End Sub

    ' Clicks the button of the next message box (a modal form of its own under Mono) when it shows;
    ' its text goes to seen.
    Public Sub AnswerMsgBox(ByVal button As String, Optional ByVal seen As Action(Of String) = Nothing)
        WhenShown(Of Form)(Sub(f)
                               If seen IsNot Nothing Then seen(String.Join(vbLf, f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                               f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
                           End Sub, Function(f) f.GetType().Name = "MessageBoxForm")
    End Sub

    ' A stored run made current, as DlgNewRun's OK leaves it, with the first polarity and option offered.
    Public Sub MakeRun(ByVal name As String, ByVal prod As String, ByVal rating As Short)
        Dim p As Short = GetProdPol(prod, rating, 1)
        AddXRecord("Run", name, New Object() {name, prod, rating, p, GetProdOpt(prod, rating, p, 1), "", "L_" & name})
        SetRun(name)
    End Sub

    ' The device blocks (*D) of model space, in insertion order.
    Public Function Devices() As List(Of AcadBlockReference)
        Return ThisDrawing.ModelSpace.OfType(Of AcadBlockReference)().Where(Function(b) b.Name.StartsWith("*D")).ToList()
    End Function

    ' The text of a block reference's attribute, or constant attribute, of that tag.
    Public Function Att(ByVal dev As AcadBlockReference, ByVal tag As String) As String
        Dim atts As IEnumerable(Of Object) = CType(dev.GetAttributes(), Object()).Concat(CType(dev.GetConstantAttributes(), Object()))
        Return atts.First(Function(a) a.TagString = tag).TextString
    End Function

    ' World extent {min, max} of the meshes and faces the device's block holds.
    Public Function Extent(ByVal dev As AcadBlockReference) As Double()()
        Dim pts As New List(Of Double())
        For Each e As AcadEntity In ThisDrawing.Blocks.Item(dev.Name)
            If TypeOf e Is AcadPolygonMesh OrElse TypeOf e Is Acad3DFace Then
                Dim c As Double() = CType(e, Object).Coordinates
                For i As Integer = 0 To c.Length - 1 Step 3
                    pts.Add(New Double() {Math.Round(c(i)), Math.Round(c(i + 1)), Math.Round(c(i + 2))})
                Next
            End If
        Next
        Return {Enumerable.Range(0, 3).Select(Function(i) pts.Min(Function(p) p(i))).ToArray(),
                Enumerable.Range(0, 3).Select(Function(i) pts.Max(Function(p) p(i))).ToArray()}
    End Function

    Public Function MenuItem(ByVal tag As String) As AcadPopupMenuItem
        Return GetMenuItem(CanCADmg.Menus.Item(0), tag)
    End Function

End Module
