' CNC_Alim: the feed units of the current run, chosen in DlgAlim and inserted at the typed point.
Public Class AlimTests

    <Fact>
    Public Sub FeedUnitOfTheRunIsInsertedAtTheTypedPoint()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        Dim types As String() = Nothing
        WhenShown(Of DlgAlim)(Sub(d)
                                  types = d.Frame1.Controls.OfType(Of RadioButton)().Where(Function(o) o.Visible).Select(Function(o) o.Text).OrderBy(Function(t) t).ToArray()
                                  d.OptUtil1.Checked = True          ' Feed unit, its first type
                                  d.CbDims.SelectedIndex = 0         ' the standard length
                                  d.BtnOK.PerformClick()
                              End Sub)
        Cmd("CNC_Alim", "500,0,0", "1000,0,0")
        Assert.Equal({"End cover", "Feed box", "Feed unit", "Feed unit with elbow"}, types)
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal({500.0, 0.0, 0.0}, CType(dev.InsertionPoint, Double()))
        Assert.Equal("KTA1600ER31", Att(dev, "REF"))
    End Sub

    ' The KS control box sits in the middle of the unit, between two lengths of casing.
    <Fact>
    Public Sub KSControlBoxIsDrawnBetweenTwoLengthsOfCasing()
        NewDrawing()
        MakeRun("A", "KSAnew", 400)
        WhenShown(Of DlgAlim)(Sub(d)
                                  d.Frame1.Controls.OfType(Of RadioButton)().Single(Function(o) o.Text = "Control box").Checked = True
                                  d.CbDims.SelectedIndex = 0
                                  d.BtnOK.PerformClick()
                              End Sub)
        Cmd("CNC_Alim", "0,0,0", "1000,0,0")
        Dim dev As AcadBlockReference = Devices().Single()
        Assert.Equal("KSA400ABT4", Att(dev, "REF"))
        Assert.Equal(3, ThisDrawing.Blocks.Item(dev.Name).OfType(Of AcadPolygonMesh)().Count(Function(m) m.MVertexCount = 2))
    End Sub

    <Fact>
    Public Sub CustomLengthOutsideTheRangeIsRefused()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        Dim answered, stayed, red As Boolean
        WhenShown(Of DlgAlim)(Sub(d)
                                  d.CbDims.SelectedIndex = 1         ' custom lengths: L1 235..734
                                  d.EdtLength1.Text = "100"
                                  AnswerMsgBox("OK", Sub(t) answered = True)
                                  d.BtnOK.PerformClick()
                                  stayed = d.Visible
                                  red = d.EdtLength1.ForeColor = Drawing.Color.Red
                                  d.BtnCancel.PerformClick()
                              End Sub)
        Cmd("CNC_Alim")
        Assert.True(answered And stayed And red)
        Assert.Empty(Devices())
    End Sub

    ' A three-pole KS 250 feed unit (block KS_alim250tri) built backwards, as its first variant is, lies
    ' where the four-pole one does: its end face 5 before the point, its casing from the point on.
    <Fact>
    Public Sub ThreePoleKSFeedUnitBuiltBackwardsStartsAtThePoint()
        NewDrawing()
        MakeRun("A", "KSAnew", 250)          ' three-pole, the first polarity offered
        WhenShown(Of DlgAlim)(Sub(d)
                                  d.Frame1.Controls.OfType(Of RadioButton)().Single(Function(o) o.Text = "Feed unit").Checked = True
                                  d.CbTyp.SelectedIndex = 0
                                  d.CbDims.SelectedIndex = 0
                                  d.BtnOK.PerformClick()
                              End Sub)
        Cmd("CNC_Alim", "0,0,0", "1000,0,0")
        Dim ext As Double()() = Extent(Devices().Single())
        Assert.Equal({-5.0, 100.0}, {ext(0)(0), ext(1)(0)})
    End Sub

End Class
