' CNC_Prop: a device's properties edited, or a custom device made from drawn objects.
Public Class PropTests

    ' A new drawing with a current KTA 1600 A run A.
    Private Shared Sub NewRun()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
    End Sub

    <Fact>
    Public Sub EditingADeviceWritesItsAttributes()
        NewRun()
        WhenShown(Of DlgStraight)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_Straight", "0,0,0", "1000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Dim noRefNoOK As Boolean
        WhenShown(Of DlgProp)(Sub(d)
                                  d.EdtRef.Text = ""                  ' a reference is needed
                                  noRefNoOK = Not d.BtnOK.Enabled
                                  d.EdtRef.Text = "KTA1600ET42C"
                                  d.EdtCom.Text = "Feeder to TR1"
                                  d.BtnOK.PerformClick()
                              End Sub)
        Cmd("CNC_Prop", dev.Handle)
        Assert.True(noRefNoOK)
        Assert.Equal("KTA1600ET42C", Att(dev, "REF"))
        Assert.Equal("Feeder to TR1", Att(dev, "COM"))
        Assert.Equal("A", Att(dev, "RUN"))
    End Sub

    <Fact>
    Public Sub ACustomDeviceIsMadeFromTheSelectedObjects()
        NewRun()
        ThisDrawing.ModelSpace.AddLine(New Double() {0, 2000, 0}, New Double() {1000, 2000, 0})
        Dim c As AcadCircle = ThisDrawing.ModelSpace.AddCircle(New Double() {500, 2500, 0}, 200)
        AnswerMsgBox("Yes")                                  ' not a device: make one
        WhenShown(Of DlgProp)(Sub(d)
                                  d.EdtRef.Text = "BOX-01"
                                  d.BtnOK.PerformClick()
                              End Sub)
        ' The line picked, the circle selected, the base point typed.
        Cmd("CNC_Prop", "1000,2000,0", c.Handle, "", "500,2000,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal({500.0, 2000.0, 0.0}, CType(dev.InsertionPoint, Double()))
        Assert.Equal("BOX-01", Att(dev, "REF"))
        Assert.Equal("A", Att(dev, "RUN"))
        ' The block holds the two objects, in place; the originals are gone.
        Dim blk As AcadBlock = ThisDrawing.Blocks.Item(dev.Name)
        Assert.Equal({"AcDbCircle", "AcDbLine"}, blk.OfType(Of AcadEntity)().Where(Function(e) Not TypeOf e Is AcadAttribute).Select(Function(e) e.ObjectName).OrderBy(Function(n) n))
        Assert.Equal({"REF_", "DIM_"}, blk.OfType(Of AcadAttribute)().Where(Function(a) a.Constant).Select(Function(a) a.TagString))
        Assert.Single(ThisDrawing.ModelSpace.OfType(Of AcadEntity)())
        Dim t As Object = Nothing, v As Object = Nothing
        dev.GetXData("GaltaZo", t, v)
        Assert.Equal("0", v(2))
    End Sub

    ' A cancelled base point ends the command, BLIPMODE restored, nothing made.
    <Fact>
    Public Sub CancellingTheBasePointMakesNothing()
        NewRun()
        ThisDrawing.SetVariable("BLIPMODE", 1)
        Dim ln As AcadLine = ThisDrawing.ModelSpace.AddLine(New Double() {0, 0, 0}, New Double() {100, 0, 0})
        AnswerMsgBox("Yes")
        Cmd("CNC_Prop", ln.Handle, "", "")
        Assert.Equal(1S, ThisDrawing.GetVariable("BLIPMODE"))
        Assert.Empty(Devices())
        Assert.Same(ln, ThisDrawing.ModelSpace.OfType(Of AcadEntity)().Single())
    End Sub

End Class
