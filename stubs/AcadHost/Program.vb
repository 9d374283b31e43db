' Stand-in host playing AutoCAD's part, not AutoCAD: it loads GaltaZo.dll as NETLOAD does and runs its
' CommandMethod subs named on standard input; prompts read their answers from the following lines.
' NEW opens a new drawing, SWITCH n makes drawing n active, -INSERT name places a block; LINE and CIRCLE
' draw as AutoCAD's own commands do. After each command it prints the drawing.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime

Public Module Program

    <STAThread>
    Sub Main(ByVal args As String())
        Dim docs As DocumentCollection = Application.DocumentManager         ' one new, empty drawing
        Dim dll As String = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GaltaZo.dll"))
        Dim cmds As Dictionary(Of String, MethodInfo) = Commands(Assembly.LoadFrom(dll))
        Console.WriteLine("Loaded " & dll & ": " & cmds.Count & " commands.")
        Do
            Console.Write("Command: ")
            Dim line As String = Application.Input.ReadLine()
            If line Is Nothing Then Exit Do
            line = line.Trim()
            If Console.IsInputRedirected Then Console.WriteLine(line)
            Dim w As String() = line.Split(" "c)
            If line = "" Then Continue Do
            If w(0).ToUpperInvariant() = "NEW" Then
                docs.Add("")
            ElseIf w(0).ToUpperInvariant() = "SWITCH" AndAlso w.Length > 1 AndAlso Val(w(1)) >= 1 AndAlso Val(w(1)) <= docs.Count Then
                docs.MdiActiveDocument = docs.Cast(Of Document)()(CInt(Val(w(1))) - 1)
            ElseIf w(0).ToUpperInvariant() = "-INSERT" AndAlso w.Length > 1 Then
                Insert(CType(docs.MdiActiveDocument.AcadDocument, AcadDocument), w(1))
            ElseIf w(0).ToUpperInvariant() = "LINE" OrElse w(0).ToUpperInvariant() = "CIRCLE" Then
                Draw(w(0).ToUpperInvariant(), CType(docs.MdiActiveDocument.AcadDocument, AcadDocument))
            ElseIf cmds.ContainsKey(w(0)) Then
                Try
                    Run(cmds(w(0)))
                Catch ex As TargetInvocationException
                    Console.WriteLine("Error: " & ex.InnerException.ToString())
                End Try
            Else
                Console.WriteLine("Unknown command """ & line & """.")
                Continue Do
            End If
            Print(docs)
        Loop
    End Sub

    ' The CommandMethod subs of a loaded plug-in, by command name (case ignored), as NETLOAD registers them.
    Public Function Commands(ByVal plugin As Assembly) As Dictionary(Of String, MethodInfo)
        Dim cmds As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each t As Type In plugin.GetTypes()
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)
                For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                    cmds(a.GlobalName) = m
                Next
            Next
        Next
        Return cmds
    End Function

    ' Runs a command; the dialogs it showed are disposed when it ends, nested ones and the message boxes
    ' they own first: Mono, finalizing a closed form later, lets go of its owner on the finalizer thread
    ' and dies there.
    Public Sub Run(ByVal m As MethodInfo)
        Try
            m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(m.DeclaringType)), Nothing)
        Finally
            For Each f As System.Windows.Forms.Form In Enumerable.Reverse(Application.Shown)
                For Each o As System.Windows.Forms.Form In f.OwnedForms
                    o.Dispose()
                Next
                f.Dispose()
            Next
            Application.Shown.Clear()
        End Try
    End Sub

    ' AutoCAD's -INSERT, as a plug-in's sent "._-insert name" leaves it to the user: a block of the drawing
    ' placed at a typed point of the current space, scale 1, rotation 0.
    Sub Insert(ByVal d As AcadDocument, ByVal name As String)
        Try
            Dim p As Object = d.Utility.GetPoint(Nothing, "Specify insertion point: ")
            Dim space As AcadBlock = If(d.ActiveSpace = AcActiveSpace.acPaperSpace AndAlso Not d.MSpace, CType(d.PaperSpace, AcadBlock), d.ModelSpace)
            space.InsertBlock(p, name, 1, 1, 1, 0)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ' LINE: a start and an end point; CIRCLE: a centre and a radius (UCS). A cancelled prompt draws nothing.
    Sub Draw(ByVal cmd As String, ByVal d As AcadDocument)
        Try
            Dim p As Object = d.Utility.GetPoint(, If(cmd = "LINE", "Specify first point: ", "Specify center point: "))
            If cmd = "LINE" Then
                d.ModelSpace.AddLine(p, d.Utility.GetPoint(p, "Specify next point: "))
            Else
                d.ModelSpace.AddCircle(p, Double.Parse(Application.Ask("Specify radius: "), Globalization.CultureInfo.InvariantCulture))
            End If
        Catch ex As Exception When TypeOf ex Is OperationCanceledException Or TypeOf ex Is FormatException Or TypeOf ex Is ArgumentException
            Console.WriteLine("*Cancel*")
        End Try
    End Sub

    ' The active drawing: one line an entity of model and paper space, the blocks defined, the sent commands.
    Sub Print(ByVal docs As DocumentCollection)
        Dim d As AcadDocument = CType(docs.MdiActiveDocument.AcadDocument, AcadDocument)
        Console.WriteLine("--- " & d.Name & " (drawing " & (docs.Cast(Of Document)().ToList().IndexOf(docs.MdiActiveDocument) + 1) & " of " & docs.Count & ")")
        For Each lay As AcadLayout In d.Layouts
            For Each e As AcadEntity In lay.Block
                Dim s As String = lay.Name & ": " & e.ObjectName.Substring(4) & " " & e.Handle & " layer " & e.Layer
                If TypeOf e Is AcadBlockReference Then s &= " block " & e.Name
                Console.WriteLine(s & " " & e.Describe())
            Next
        Next
        For Each b As AcadBlock In d.Blocks
            If Not b.IsLayout Then Console.WriteLine("Block " & b.Name & ": " & b.Count & " entities")
        Next
        For Each c As String In d.SentCommands
            Console.WriteLine("Sent: " & c)
        Next
        d.SentCommands.Clear()
    End Sub

End Module
