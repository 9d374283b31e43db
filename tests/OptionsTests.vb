' Device options: DlgOptions opened from DlgDirChg's BtnOption (KT straights offer no options, KT elbows the angle, KS elbows fire barriers).
Public Class OptionsTests

    ' BtnOption clicked: under Mono only a click (CheckState) raises CheckStateChanged, not setting Checked.
    Private Shared Sub ClickOption(ByVal d As DlgDirChg)
        ' Setting CheckState opens DlgOptions from DlgDirChg's handler, so each test queues its
        ' DlgOptions handler before this call.
        d.BtnOption.CheckState = CheckState.Checked
    End Sub

    <Fact>
    Public Sub ElbowAngleChosenInTheOptionsReachesTheElbow()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        ' The DlgOptions handler is queued inside the DlgDirChg one because the options dialog
        ' opens only from that click while DlgDirChg is showing.
        WhenShown(Of DlgDirChg)(Sub(d)
                                    WhenShown(Of DlgOptions)(Sub(o)
                                                                 o.EdtAng.Text = "135"
                                                                 o.BtnOK.PerformClick()
                                                             End Sub)
                                    ClickOption(d)
                                    d.BtnOK.PerformClick()
                                End Sub)
        Cmd("CNC_Elbow", "3000,0,0", "4000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("W=135", Att(dev, "DIM"))
        ' Leg a runs 300 along X, leg b 300 turned 45° off it to the right (at 90° it ends at y -300).
        Dim xs As New List(Of Double), ys As New List(Of Double)
        ' Collects X and Y of every polygon-mesh vertex in the elbow's block definition;
        ' Coordinates is a flat x,y,z array, hence the step of 3.
        For Each e As AcadEntity In ThisDrawing.Blocks.Item(dev.Name)
            If TypeOf e Is AcadPolygonMesh Then
                Dim c As Double() = CType(e, AcadPolygonMesh).Coordinates
                For i As Integer = 0 To c.Length - 1 Step 3
                    xs.Add(Math.Round(c(i))) : ys.Add(Math.Round(c(i + 1)))
                Next
            End If
        Next
        ' Worked: at 135 leg b runs 45° off X, so its 300 adds about 212 in X and -212 in Y, and
        ' the tilted 70 half-width of the section adds about 49.5 more to each: 3000+300+212+49.5
        ' ≈ 3562 and -212-49.5 ≈ -262; the unturned leg a gives y up to 70.
        Assert.Equal({3000.0, 3562.0, -262.0, 70.0}, {xs.Min(), xs.Max(), ys.Min(), ys.Max()})
    End Sub

    <Fact>
    Public Sub AngleOutsideTheRangeIsRefused()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        Dim answered, stayed, red As Boolean
        WhenShown(Of DlgDirChg)(Sub(d)
                                    WhenShown(Of DlgOptions)(Sub(o)
                                                                 o.EdtAng.Text = "180"          ' 90..179
                                                                 ' Answers the refusal message box and records that
                                                                 ' it appeared.
                                                                 AnswerMsgBox("OK", Sub(t) answered = True)
                                                                 o.BtnOK.PerformClick()
                                                                 ' Read right after the click: a refused angle keeps
                                                                 ' the dialog open and turns the field red instead of
                                                                 ' closing.
                                                                 stayed = o.Visible
                                                                 red = o.EdtAng.ForeColor = Drawing.Color.Red
                                                                 o.BtnCancel.PerformClick()
                                                             End Sub)
                                    ClickOption(d)
                                    ' Cancelling DlgDirChg after the refusal is why no device is
                                    ' drawn and CNC_Elbow gets no points.
                                    d.BtnCancel.PerformClick()
                                End Sub)
        Cmd("CNC_Elbow")
        Assert.True(answered And stayed And red)
        Assert.Empty(Devices())
    End Sub

    <Fact>
    Public Sub ElbowWithFireBarriersHoldsTheBarrierFittings()
        NewDrawing()
        MakeRun("A", "KSAnew", 400)
        WhenShown(Of DlgDirChg)(Sub(d)
                                    d.CbProp.SelectedIndex = 0          ' Right
                                    d.CbDims.SelectedIndex = 1          ' custom lengths
                                    WhenShown(Of DlgOptions)(Sub(o)
                                                                 ' Both barriers on, each with its distance: 500
                                                                 ' along leg a, 400 along leg b from the corner.
                                                                 o.ChkFb1.Checked = True
                                                                 o.EdtFb1.Text = "500"
                                                                 o.ChkFb2.Checked = True
                                                                 o.EdtFb2.Text = "400"
                                                                 o.BtnOK.PerformClick()
                                                             End Sub)
                                    ClickOption(d)
                                    d.EdtLength1.Text = "1000"
                                    d.EdtLength2.Text = "800"
                                    d.BtnOK.PerformClick()
                                End Sub)
        ' The start at 0,0,0 and the direction along X, with EdtLength1 at 1000, put leg a on +X
        ' and the corner at 1000,0.
        Cmd("CNC_Elbow", "0,0,0", "1000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("KSA400DLR43F", Att(dev, "REF"))
        Assert.Equal("A=1000,B=800,Xa=500,Ya=500,b400", Att(dev, "DIM"))
        ' The barrier fittings, exploded into the device's block, stand across leg a 500 from its start and
        ' across leg b (turned right, -Y) 400 from the corner: their centres.
        Dim centres As IEnumerable(Of String) = ThisDrawing.Blocks.Item(dev.Name).OfType(Of Acad3DFace)().Select(
            Function(f) String.Join(",", {0, 1}.Select(Function(k) Math.Round(Enumerable.Range(0, 4).Average(Function(v) CDbl(f.Coordinates(3 * v + k)))))))
        ' Each face's centre is the mean of its four corners; sorted as strings, "1000,-400" (400
        ' down leg b from the corner) comes before "500,0" (on leg a).
        Assert.Equal({"1000,-400", "500,0"}, centres.OrderBy(Function(c) c))
    End Sub

End Class
