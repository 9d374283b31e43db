Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

' Device insertion: CNC_Straight, CNC_Elbow, CNC_TapOff and CNC_Acc, and the rules they rest on.
Public Class DeviceTests

    ' A new drawing with a current run A, stored as DlgNewRun's OK stores it (layer A).
    Private Shared Sub NewRun(ByVal prod As String, ByVal rating As Short, ByVal pol As Short)
        NewDrawing()
        AddXRecord("Run", "A", New Object() {"A", prod, rating, pol, 1S, "", "A"})
        SetRun("A")
    End Sub

    <Fact>
    Public Sub StraightIsDrawnFromTheTypedPointAlongTheTypedDirection()
        NewRun("KTA", 1600, 4)
        WhenShown(Of DlgStraight)(Sub(d)
                                      d.CbDims.SelectedIndex = 1      ' a custom length
                                      d.EdtLength1.Text = "3000"
                                      d.BtnOK.PerformClick()
                                  End Sub)
        Cmd("CNC_Straight", "100,200,0", "100,1200,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("A", dev.Layer)
        Assert.Equal("KTA1600ET43D", Att(dev, "REF"))
        Assert.Equal("l=3000", Att(dev, "DIM"))
        ' The KT casing (140 wide, 164 high at 1600 A) swept 3000 along Y from the typed point.
        Dim ext As Double()() = Extent(dev)
        Assert.Equal({30.0, 200.0, -82.0}, ext(0))
        Assert.Equal({170.0, 3200.0, 82.0}, ext(1))
        ' XData ties it to the program, with the way from the insertion point to the straight's middle.
        Dim t As Object = Nothing, v As Object = Nothing
        dev.GetXData("GaltaZo", t, v)
        Assert.Equal("GaltaZo", v(0))
        Assert.Equal({0.0, 1500.0, 0.0}, CType(v(1), Double()).Select(Function(x) Math.Round(x)).ToArray())
    End Sub

    ' The other catalogues' straights (KV's profiles are withdrawn: KVA_Profiles_ offers no rating).
    <Theory>
    <InlineData("KSAnew", 100, 2, "KSA250ET43A")>
    <InlineData("KRA", 1600, 1, "KRA1600ET315")>
    Public Sub StraightOfEachCatalogueIsSweptToItsLength(ByVal prod As String, ByVal rating As Short, ByVal group As Integer, ByVal ref As String)
        NewRun(prod, rating, 3)
        WhenShown(Of DlgStraight)(Sub(d)
                                      CType(d.Frame1.Controls("OptUtil" & group), RadioButton).Checked = True
                                      d.CbDims.SelectedIndex = d.CbDims.Items.Count - 1
                                      d.EdtLength1.Text = "1500"
                                      d.BtnOK.PerformClick()
                                  End Sub)
        Cmd("CNC_Straight", "0,0,0", "1000,0,0")
        Dim dev As AcadBlockReference = Devices().Single(Function(b) Att(b, "REF") = ref)
        Dim ext As Double()() = Extent(dev)
        Assert.Equal(0.0, ext(0)(0))
        Assert.Equal(1500.0, ext(1)(0))
    End Sub

    <Fact>
    Public Sub StraightLengthOutsideTheRangeIsRefused()
        NewRun("KTA", 1600, 4)
        Dim message As Boolean, stayed As Boolean
        WhenShown(Of DlgStraight)(Sub(d)
                                      d.CbDims.SelectedIndex = 1
                                      d.EdtLength1.Text = "5000"     ' the range is 500..3000
                                      AnswerMsgBox("OK", Sub(t) message = True)
                                      d.BtnOK.PerformClick()
                                      stayed = d.Visible
                                      d.BtnCancel.PerformClick()
                                  End Sub)
        Cmd("CNC_Straight")
        Assert.True(message)
        Assert.True(stayed)
        Assert.Empty(Devices())
    End Sub

    <Fact>
    Public Sub ElbowTurnsAtTheTypedPoint()
        NewRun("KTA", 1600, 4)
        WhenShown(Of DlgDirChg)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_Elbow", "3000,0,0", "4000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("KTA1600LP4A2", Att(dev, "REF"))
        Assert.Equal("a=300,b=300", Att(dev, "LAB_"))
        ' Leg a runs 300 along X, leg b 300 to the right (-Y).
        Dim ext As Double()() = Extent(dev)
        Assert.Equal({3000.0, -300.0, -82.0}, ext(0))
        Assert.Equal({3370.0, 70.0, 82.0}, ext(1))
    End Sub

    <Fact>
    Public Sub TapOffIsInsertedAtTheTypedPoint()
        NewRun("KTA", 1600, 4)
        WhenShown(Of DlgTapOff)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_TapOff", "1000,0,0", "2000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("KSB50SF4", Att(dev, "REF"))
        Assert.Equal({1000.0, 0.0, 0.0}, CType(dev.InsertionPoint, Double()))
        Assert.Contains(ThisDrawing.Blocks.Item(dev.Name).OfType(Of AcadBlockReference)(), Function(b) b.Name = "KSB_2_50sf4")
    End Sub

    <Fact>
    Public Sub AccessoryIsStretchedToTheRunsProfile()
        NewRun("KTA", 1600, 4)
        WhenShown(Of DlgAcc)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_Acc", "0,0,0", "1000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("KTA1600YA4", Att(dev, "REF"))
        Dim ext As Double()() = Extent(dev)
        Assert.Equal({0.0, -70.0, -82.0}, ext(0))
        Assert.Equal({0.0, 70.0, 82.0}, ext(1))
    End Sub


    <Fact>
    Public Sub RefAndDimOfAKTStraight()
        NewRun("KTA", 1600, 4)
        ' A standard length: its hundreds in the reference, no DIM, the length on the label.
        Dim p As Object = New Object() {5639S, 200S, 4000S, 0}
        Assert.Equal("KTA1600ET440", GetRef(p))
        Assert.Equal("", GetDim(p))
        Assert.Equal("l=4000", GetDim(p, True))
        ' A custom length (208): the length bracket's code, and the length in DIM.
        p = New Object() {5639S, 200S, 2500S, 0, 208S, 1S, 0}
        Assert.Equal("KTA1600ET42C", GetRef(p))
        Assert.Equal("l=2500", GetDim(p))
    End Sub

    <Fact>
    Public Sub FindParamTakesTheLastMatchAndUpdateParamAppendsAMissingKey()
        Dim p As Object = New Object() {5639S, 200S, 3000S, 0, 200S, 2500S, 0}
        Dim v1 As Object = Nothing, v2 As Object = Nothing
        Assert.True(FindParam(200S, p, v1, v2))
        Assert.Equal(2500S, v1)
        UpdateParam(200S, p, 1000S, 0)
        UpdateParam(218S, p, 1, 0)
        Assert.Equal(New Object() {5639S, 200S, 3000S, 0, 200S, 1000S, 0, 218S, 1, 0}, p)
        ' Clearing the last 200 shows the earlier one again.
        UpdateParam(200S, p, Nothing, Nothing)
        Assert.True(FindParam(200S, p, v1, v2))
        Assert.Equal(3000S, v1)
        Assert.False(FindParam(217S, p, v1, v2))
    End Sub

    ' ToolsACAD.UCS as InsertDev3D and the catalogues use it: moves and turns pushed on a stack.
    <Fact>
    Public Sub UCSKeywordsMoveTurnAndRestoreTheUCS()
        NewDrawing()
        Dim world As Func(Of Double(), Double()) = Function(pt) CType(ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0), Double()).Select(Function(x) Math.Round(x, 6)).ToArray()
        UCS("PUSH+TRANSX", 100)
        UCS("ROTZ", Nothing, 90, 0)                       ' degrees in x
        Assert.Equal({100.0, 10.0, 0.0}, world({10.0, 0, 0}))
        UCS("PUSH+ROTX", Nothing, Nothing, Math.PI / 2)   ' radians in y: UCS Y turns to Z
        Assert.Equal({100.0, 0.0, 10.0}, world({0, 10.0, 0}))
        UCS("POP")
        Assert.Equal({90.0, 0.0, 0.0}, world({0, 10.0, 0}))
        ' POPUSH restores the saved system and keeps the current one for the next POP.
        UCS("POPUSH")
        Assert.Equal({10.0, 0.0, 0.0}, world({10.0, 0, 0}))
        UCS("POP")
        Assert.Equal({100.0, 10.0, 0.0}, world({10.0, 0, 0}))
        Assert.True(UCS("RAZ"))                           ' the stack is balanced
    End Sub

    ' A KS offset to the left takes a custom first leg, as the other offsets do (250..750): the box is not fixed.
    <Fact>
    Public Sub KSOffsetToTheLeftTakesACustomFirstLeg()
        NewRun("KSAnew", 400, 4)
        Dim fixed As Boolean
        WhenShown(Of DlgDirChg)(Sub(d)
                                    d.Frame1.Controls.OfType(Of RadioButton)().Single(Function(o) o.Text = "Offset").Checked = True
                                    d.CbProp.SelectedIndex = 1          ' Left, in custom lengths only
                                    fixed = d.EdtLength1.ReadOnly
                                    d.EdtLength1.Text = "500"
                                    d.EdtLength2.Text = "300"
                                    d.EdtLength3.Text = "400"
                                    d.BtnOK.PerformClick()
                                End Sub)
        Cmd("CNC_Elbow", "0,0,0", "1000,0,0")
        Assert.False(fixed)
        Assert.Equal("A=500,B=300,C=400", Att(Devices().Single(), "DIM"))
    End Sub

End Class
