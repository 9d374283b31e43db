Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

' Device labels and supports: CNC_Labels and CNC_Supp, and the rules they rest on.
Public Class LabelSupportTests

    Private Shared Sub Straight(ByVal len As String, ByVal p1 As String, ByVal p2 As String)
        WhenShown(Of DlgStraight)(Sub(d)
                                      If len <> "" Then d.CbDims.SelectedIndex = 1 : d.EdtLength1.Text = len
                                      d.BtnOK.PerformClick()
                                  End Sub)
        Cmd("CNC_Straight", p1, p2)
    End Sub

    ' A KTA 1600 A run A: a straight of 3000 from 0,0,0 along X, a standard one (4000) after it, an elbow
    ' turning right at 7000, and a straight of 2000 from the elbow's end along -Y. Its devices, in order.
    Private Shared Function BuildRun() As List(Of AcadBlockReference)
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        Straight("3000", "0,0,0", "1000,0,0")
        Straight("", "3000,0,0", "4000,0,0")
        WhenShown(Of DlgDirChg)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_Elbow", "7000,0,0", "8000,0,0")
        Straight("2000", "7300,-300,0", "7300,-1300,0")
        Return Refs("`*D*")
    End Function

    ' What CNC_BOM's layout table leaves: the devices numbered in their POS attributes, a BOM_A block.
    Private Shared Sub Numbered(ByVal devs As List(Of AcadBlockReference))
        For i As Integer = 0 To devs.Count - 1
            CType(devs(i).GetAttributes(), Object()).First(Function(a) a.TagString = "POS").TextString = CStr(i + 1)
        Next
        ThisDrawing.PaperSpace.InsertBlock(New Double() {0, 0, 0}, ThisDrawing.Blocks.Add(New Double() {0, 0, 0}, "BOM_A").Name, 1, 1, 1, 0)
    End Sub

    Private Shared Function Refs(ByVal pattern As String) As List(Of AcadBlockReference)
        Return ThisDrawing.ModelSpace.OfType(Of AcadBlockReference)().Where(Function(b) b.Name Like pattern.Replace("`", "")).ToList()
    End Function

    Private Shared Function Leaders() As List(Of AcadLeader)
        Return ThisDrawing.ModelSpace.OfType(Of AcadLeader)().ToList()
    End Function

    Private Shared Function ConstAtt(ByVal b As AcadBlockReference, ByVal tag As String) As String
        Return CType(b.GetConstantAttributes(), Object()).First(Function(a) a.TagString = tag).TextString
    End Function

    ' Answers the next DlgDevLabel: Delete when del, else generate for the run shown.
    Private Shared Sub Dialog(ByVal command As String, Optional ByVal del As Boolean = False)
        WhenShown(Of DlgDevLabel)(Sub(d)
                                      If del Then d.OptDel.Checked = True
                                      d.BtnOK.PerformClick()
                                  End Sub)
        Cmd(command)
    End Sub

    Private Shared Function Round(ByVal p As Object) As Double()
        Return CType(p, Double()).Select(Function(x) Math.Round(x)).ToArray()
    End Function

    <Fact>
    Public Sub EachDeviceGetsOneLabelTiedByXDataAndReusedNextTime()
        Dim devs As List(Of AcadBlockReference) = BuildRun()
        Numbered(devs)
        Dialog("CNC_Labels")
        Dim labels As List(Of AcadBlockReference) = Refs("`*L*")
        Assert.Equal(4, labels.Count)
        Assert.Equal(4, Leaders().Count)
        For Each dev As AcadBlockReference In devs
            Dim t As Object = Nothing, v As Object = Nothing
            dev.GetXData("GaltaZo", t, v)
            Dim label As AcadBlockReference = ThisDrawing.HandleToObject(v(Array.IndexOf(CType(t, Short()), 1005S)))
            Assert.Equal(dev.Handle, ConstAtt(label, "DEV"))
            Assert.Equal("A", ConstAtt(label, "RUN"))
            Dim leader As AcadLeader = Leaders().Single(Function(l) l.Annotation Is label)
            Assert.Equal("LABEL", leader.Layer)
        Next
        ' The first straight's label: its position and series, 10 above its middle, where the leader starts.
        Dim first As AcadBlockReference = labels.Single(Function(l) ConstAtt(l, "DEV") = devs(0).Handle)
        Assert.Equal("%%UA.1", ConstAtt(first, "POS"))
        Assert.Equal(" ET", ConstAtt(first, "REF"))
        Assert.Equal({1500.0, 10.0, 0.0}, Round(first.InsertionPoint))
        Assert.Equal({1500.0, 0.0, 0.0, 1500.0, 10.0, 0.0}, Round(Leaders().Single(Function(l) l.Annotation Is first).Coordinates))
        ' Run again: the same labels are kept, none added.
        Dialog("CNC_Labels")
        Assert.Equal(labels.Select(Function(l) l.Handle), Refs("`*L*").Select(Function(l) l.Handle))
        Assert.Equal(4, Leaders().Count)
    End Sub

    <Fact>
    Public Sub SupportsGoAlongTheStraightsAtTheCatalogueSpacing()
        Dim devs As List(Of AcadBlockReference) = BuildRun()
        Dialog("CNC_Supp")
        ' Up to 3000 one support in the middle, above that two at the thirds; the elbow has none.
        Dim where As Func(Of IEnumerable(Of String)) = Function() Refs("`*S*").Select(Function(s) ConstAtt(s, "DEV") & " " & String.Join(",", Round(s.InsertionPoint))).OrderBy(Function(s) s)
        Dim expected As String() = {devs(0).Handle & " 1500,0,0", devs(1).Handle & " 4333,0,0", devs(1).Handle & " 5667,0,0", devs(3).Handle & " 7300,-1300,0"}
        Assert.Equal(expected.OrderBy(Function(s) s), where())
        ' Each support is the frame stretched around the run's section (140 x 164).
        Dim pts As List(Of Double()) = ThisDrawing.Blocks.Item(Refs("`*S*").First(Function(s) ConstAtt(s, "DEV") = devs(0).Handle).Name).OfType(Of Acad3DFace)().
            SelectMany(Function(f) Enumerable.Range(0, 4).Select(Function(i) Round(f.Coordinate(i)))).ToList()
        Assert.Equal(4, pts.Count \ 4)
        Assert.Equal({-70.0, 70.0, -82.0, 82.0}, {pts.Min(Function(p) p(1)), pts.Max(Function(p) p(1)), pts.Min(Function(p) p(2)), pts.Max(Function(p) p(2))})
        ' Run again: the supports are replaced, not doubled.
        Dialog("CNC_Supp")
        Assert.Equal(expected.OrderBy(Function(s) s), where())
    End Sub

    <Fact>
    Public Sub AnErasedDeviceLosesItsLabelAndSupportsAndDeleteRemovesTheRest()
        Dim devs As List(Of AcadBlockReference) = BuildRun()
        Numbered(devs)
        Dialog("CNC_Labels")
        Dialog("CNC_Supp")
        devs(1).Delete()
        Dialog("CNC_Labels")
        Assert.Equal(3, Refs("`*L*").Count)
        Assert.Equal(3, Leaders().Count)
        Assert.DoesNotContain(Refs("`*L*"), Function(l) ConstAtt(l, "DEV") = devs(1).Handle)
        Dialog("CNC_Supp")
        Assert.Equal(2, Refs("`*S*").Count)
        Assert.DoesNotContain(Refs("`*S*"), Function(s) ConstAtt(s, "DEV") = devs(1).Handle)
        Dialog("CNC_Labels", True)
        Assert.Empty(Refs("`*L*"))
        Assert.Empty(Leaders())
        Dialog("CNC_Supp", True)
        Assert.Empty(Refs("`*S*"))
        Assert.Equal(3, Refs("`*D*").Count)
    End Sub

    ' The dialog offers what the chosen run allows: supports only for a product that has them, labels
    ' only once a bill of materials numbered the devices; with nothing to do OK stays disabled.
    <Fact>
    Public Sub TheDialogOffersOnlyWhatTheChosenRunAllows()
        NewDrawing()
        MakeRun("B", "KSC", GetProdRating("KSC", 1))
        MakeRun("A", "KTA", 1600)
        Dim seen As New List(Of Boolean)
        WhenShown(Of DlgDevLabel)(Sub(d)
                                      d.CbRun.SelectedIndex = d.CbRun.Items.IndexOf("B")
                                      seen.AddRange({d.OptGen.Enabled, d.BtnOK.Enabled})
                                      d.CbRun.SelectedIndex = d.CbRun.Items.IndexOf("A")
                                      seen.AddRange({d.OptGen.Enabled, d.BtnOK.Enabled})
                                      d.BtnCancel.PerformClick()
                                  End Sub)
        Cmd("CNC_Supp")
        Assert.Equal({False, False, True, True}, seen)
        seen.Clear()
        WhenShown(Of DlgDevLabel)(Sub(d)
                                      seen.AddRange({d.OptGen.Enabled, d.BtnOK.Enabled})
                                      d.BtnCancel.PerformClick()
                                  End Sub)
        Cmd("CNC_Labels")
        Assert.Equal({False, False}, seen)
    End Sub

End Class
