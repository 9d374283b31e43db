Imports System.IO
Imports System.Reflection

' CNC_Import: a run and its devices read from a .C3D file, then the import report. The files are
' tests/data, copied by tests/run two folders above the installed tests (xunit runs in their folder).
Public Class ImportTests

    Private Const Data As String = "../../data/"

    ' Picks the file in DlgImport's open-file dialog (a modal form of its own under Mono) as a user does.
    Private Shared Sub ChooseFile(ByVal d As DlgImport, ByVal file As String)
        Dim bf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        WhenShown(Of Form)(Sub(f)
                               CType(GetType(FileDialog).GetField("fileNameComboBox", bf).GetValue(d.DlgOpenFile), ComboBox).Text = Path.GetFullPath(file)
                               CType(GetType(FileDialog).GetField("openSaveButton", bf).GetValue(d.DlgOpenFile), Button).PerformClick()
                           End Sub, Function(f) f.GetType().Name = "DialogForm")
        d.BtnSelect.PerformClick()
    End Sub

    ' Imports the file into a new run named in DlgNewRun, the picked points answered; returns the report,
    ' whose OK a message box may follow (answered by answer).
    Private Shared Function Import(ByVal file As String, ByVal answer As String, ByVal ParamArray points As String()) As String
        Dim report As String = Nothing
        WhenShown(Of DlgImport)(Sub(d)
                                    ChooseFile(d, file)
                                    WhenShown(Of DlgNewRun)(Sub(n)
                                                                n.EdtName.Text = "Hall"
                                                                n.BtnOK.PerformClick()
                                                            End Sub)
                                    WhenShown(Of DlgImport)(Sub(r)
                                                                report = r.EdtRes.Text
                                                                If answer <> "" Then AnswerMsgBox(answer)
                                                                r.BtnCancel.PerformClick()
                                                            End Sub, Function(r) r.EdtRes.Visible)
                                    d.BtnImport.PerformClick()
                                End Sub)
        Cmd("CNC_Import", points)
        Return report
    End Function

    ' The device blocks (*D) of model space: reference and insertion point.
    Private Shared Function Devices() As List(Of String)
        Return ThisDrawing.ModelSpace.OfType(Of AcadBlockReference)().Where(Function(b) b.Name.StartsWith("*D")).Select(
            Function(b) CStr(CType(b.GetAttributes(), Object()).First(Function(a) a.TagString = "REF").TextString) & " " &
                        String.Join(",", CType(b.InsertionPoint, Double()).Select(Function(x) Math.Round(x)))).ToList()
    End Function

    ' A feed unit, two straights and an elbow, chained by the file's moves from the picked start: along X,
    ' then turned right (-Y) after the elbow. The tap-off side is picked up (+Y in the picking system).
    <Fact>
    Public Sub ImportDrawsTheFilesDevicesOnANewRunAndReportsTheCount()
        NewDrawing()
        Dim report As String = Import(Data & "Import.C3D", "", "0,0,0", "1000,0,0", "1000,0,0")
        Assert.Equal({"Hall", "KTA", 1600S, 4S, 1S, "Hall 2", "L_Hall"}, CType(CurrentRun, Object()))
        Assert.Equal({"KTA1600ER41 0,0,0", "KTA1600ET420 235,0,0", "KTA1600LP4A2 2235,0,0", "KTA1600ET420 2535,-300,0"}, Devices())
        Assert.StartsWith(GetMsg(2531), report)
        Assert.Contains(GetMsg(2535) & " 4 / 4", report)
    End Sub

    ' An unknown device code is reported with its reference and not drawn; the file's other device is.
    <Fact>
    Public Sub AnUnknownDeviceIsReportedAndNotInserted()
        NewDrawing()
        Dim report As String = Import(Data & "BadDev.C3D", "", "0,0,0", "1000,0,0", "1000,0,0")
        Assert.Equal({"KTA1600ET420 0,0,0"}, Devices())
        Assert.Contains(GetMsg(2535) & " 1 / 2", report)
        Assert.Contains(GetMsg(2536) & " (KTA1600ET4ZZ)", report)
    End Sub

    ' A cancelled pick stops the import; the report's OK offers to delete the new run, and Yes does.
    <Fact>
    Public Sub ACancelledImportsRunCanBeDeleted()
        NewDrawing()
        Dim report As String = Import(Data & "Import.C3D", "Yes", "", "")
        Assert.StartsWith(GetMsg(2532), report)
        Assert.Equal(3S, GetXRecord("Run", "Hall", Nothing))
        Assert.Equal("", CurrentRun(0))
    End Sub

    ' A rating the catalogue lacks is refused with the dialog's message; Import stays disabled.
    <Fact>
    Public Sub ARatingTheCatalogueLacksIsRefused()
        NewDrawing()
        Dim file As String = Data & "Rating.C3D"
        IO.File.WriteAllText(file, IO.File.ReadAllText(Data & "Import.C3D").Replace("rating:1600", "rating:1700"))
        Dim bad As String = Nothing, enabled As Boolean = True
        WhenShown(Of DlgImport)(Sub(d)
                                    ChooseFile(d, file)
                                    bad = d.TxtBad.Text
                                    enabled = d.BtnImport.Enabled
                                    d.BtnCancel.PerformClick()
                                End Sub)
        Cmd("CNC_Import")
        Assert.Equal(GetMsg(2521), bad)
        Assert.False(enabled)
        Assert.Equal(3S, GetXRecord("Run", "Imp", Nothing))
    End Sub

    ' A KS file of the old step (a negative option) keeps the step on the run it is imported into, also when
    ' its run's name is taken and the new run gets another.
    <Fact>
    Public Sub AnOldStepFileKeepsItsStepWhenItsNameIsTaken()
        NewDrawing()
        MakeRun("Imp", "KSAnew", 400)
        Dim file As String = Data & "Step.C3D"
        IO.File.WriteAllText(file, IO.File.ReadAllText(Data & "Import.C3D").Replace("prod:KTA", "prod:KSAnew").Replace("rating:1600", "rating:400").Replace("opt:1", "opt:-1"))
        Import(file, "", "0,0,0", "1000,0,0", "1000,0,0")
        Dim v As Object = Nothing
        Assert.True(GetProp("Hall", "KS_STEP", v) AndAlso v = 0)
    End Sub

End Class
