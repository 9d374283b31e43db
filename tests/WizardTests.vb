' Wizards: CNC_WizardH (sub CNC_Line) lays a line of straights, CNC_WizardV (sub CNC_Rising) a rising main.
Public Class WizardTests

    ' "min..max" of coordinate i (0 = X, 2 = Z) over the meshes and faces of the device's block.
    Private Shared Function Range(ByVal dev As AcadBlockReference, ByVal i As Integer) As String
        ' Coordinates are read from the block definition, so they are in the block's own axes and
        ' do not depend on the insertion point.
        Dim v As New List(Of Double)
        For Each e As AcadEntity In ThisDrawing.Blocks.Item(dev.Name)
            ' Only meshes and 3D faces count; if the block has neither, v stays empty and Min()
            ' throws.
            If TypeOf e Is AcadPolygonMesh OrElse TypeOf e Is Acad3DFace Then
                ' The coordinates are fetched late-bound through Object, since AcadEntity does not
                ' expose them; they form flat x, y, z triples.
                Dim c As Double() = CType(e, Object).Coordinates
                ' Starting at i and stepping by 3 picks the same axis from every vertex, for
                ' example X at 0, 3, 6.
                For j As Integer = i To c.Length - 1 Step 3
                    ' Rounding to whole millimetres makes small drift vanish, so a 2 m bar along X
                    ' reads "0..2000".
                    v.Add(Math.Round(c(j)))
                Next
            End If
        Next
        Return v.Min() & ".." & v.Max()
    End Function

    <Fact>
    Public Sub LineLaysTheStraightOneBarApartAlongX()
        NewDrawing()
        MakeRun("A", "KTA", 1600S)
        Dim okWithNone As Boolean = True
        WhenShown(Of DlgWizard1)(Sub(d)
                                     d.CbDev.SelectedIndex = 1      ' 2 m bars of the feeder straight
                                     d.EdtNb.Text = "0"
                                     ' The enabled state is captured with a count of 0 and
                                     ' asserted only after the command returns.
                                     okWithNone = d.BtnOK.Enabled
                                     d.EdtNb.Text = "4"
                                     d.BtnOK.PerformClick()
                                 End Sub)
        ' The second point sets only the direction: the bars are 1000 apart in the input but are
        ' still placed one 2000 bar length apart.
        Cmd("CNC_WizardH", "0,0,0", "1000,0,0")
        Assert.False(okWithNone)
        Dim devs As List(Of AcadBlockReference) = Devices()
        ' Four bars from 0 at a 2000 step give X = 0, 2000, 4000 and 6000.
        Assert.Equal({0.0, 2000.0, 4000.0, 6000.0}, devs.Select(Function(b) CType(b.InsertionPoint, Double())(0)).ToArray())
        Assert.All(devs, Sub(b) Assert.Equal(devs(0).Name, b.Name))
        Assert.Equal("KTA1600ET320", Att(devs(0), "REF"))
        Assert.Equal("0..2000", Range(devs(0), 0))
    End Sub

    <Fact>
    Public Sub RisingStacksTheStraightsFloorByFloorAlongZ()
        NewDrawing()
        MakeRun("A", "KTA", 1600S)
        Dim addTooHigh As Boolean = True
        WhenShown(Of DlgWizard2)(Sub(d)
                                     d.EdtH.Text = "2700"           ' the base allows 200..2600
                                     ' 2700 lies above the 200..2600 range, so Add is disabled.
                                     addTooHigh = d.BtnAdd.Enabled
                                     d.EdtH.Text = "1000"
                                     For i As Integer = 1 To 3      ' three floors of 3 m
                                         d.BtnAdd.PerformClick()
                                         d.EdtH.Text = "3000"
                                     Next
                                     d.BtnOK.PerformClick()
                                 End Sub)
        ' The empty answer accepts the default at the second prompt; the third point gives the
        ' tap-off side.
        Cmd("CNC_WizardV", "0,0,0", "", "0,-1000,0")      ' foot, <vertical>, tap-off side
        Assert.False(addTooHigh)
        Dim devs As List(Of AcadBlockReference) = Devices()
        ' Each floor: a feeder straight to its plug-in straight of 2 m, a fixing 1150 below the top.
        Assert.Equal({"l=1400 0..1400", "l=2000 1400..3400", "l=1000 3400..4400", "l=2000 4400..6400", "l=1000 6400..7400", "l=2000 7400..9400"},
                     devs.Where(Function(b) Att(b, "LAB_") <> "").Select(Function(b) Att(b, "LAB_") & " " & Range(b, 2)).ToArray())
        ' Each fixing is 1150 below its floor top: 3400 - 1150 = 2250, then 5250 and 8250.
        Assert.Equal({2250.0, 5250.0, 8250.0}, devs.Where(Function(b) Att(b, "REF") = "KTB0164ZA51").Select(Function(b) CType(b.InsertionPoint, Double())(2)).ToArray())
        Assert.Equal("KTB0164FA", Att(devs.Last(), "REF"))                 ' the end cover on top
        Assert.Equal(9400.0, CType(devs.Last().InsertionPoint, Double())(2))
    End Sub

    ' A KS floor is a lower piece and a standard section of 2500 from 3400 up, 2000 below: 3400 gives 900 + 2500.
    <Fact>
    Public Sub RisingKSFloorsOfLowerPieceAndSection()
        NewDrawing()
        MakeRun("A", "KSAnew", 400S)
        WhenShown(Of DlgWizard2)(Sub(d)
                                     d.EdtH.Text = "1000"
                                     d.BtnAdd.PerformClick()
                                     d.EdtH.Text = "3400"
                                     d.BtnAdd.PerformClick()
                                     d.EdtH.Text = "3000"
                                     d.BtnOK.PerformClick()
                                 End Sub)
        Cmd("CNC_WizardV", "0,0,0", "", "0,-1000,0")
        Dim devs As List(Of AcadBlockReference) = Devices()
        ' The sections start 1450 and 900 above their lower pieces at 0 and 3950, and the last one
        ' runs from 4850 to the end cover at 6850.
        Assert.Equal({"KSA400CM4AF 0", "KSA400EV4254 1450", "KSA400CM4AF 3950", "KSA400EV4203 4850"},
                     devs.Where(Function(b) Att(b, "REF").StartsWith("KSA")).Select(Function(b) Att(b, "REF") & " " & CType(b.InsertionPoint, Double())(2)).ToArray())
        Assert.Equal(6850.0, CType(devs.Last().InsertionPoint, Double())(2))      ' the end cover on top
    End Sub

    ' Fire barriers go in 100 below each floor; the fixing beside them stays.
    <Fact>
    Public Sub RisingWithFireBarriersKeepsItsFixings()
        NewDrawing()
        MakeRun("A", "KTA", 1600S)
        WhenShown(Of DlgWizard2)(Sub(d)
                                     d.ChkSpk.Checked = True
                                     d.EdtH.Text = "1000"
                                     d.BtnAdd.PerformClick()
                                     d.EdtH.Text = "3500"
                                     ' The answer is queued before BtnOK, so the message box
                                     ' raised while confirming is answered.
                                     AnswerMsgBox("OK")
                                     d.BtnOK.PerformClick()
                                 End Sub)
        Cmd("CNC_WizardV", "0,0,0", "", "0,-1000,0")
        ' The lambda calls Devices() again on each use and returns the Z insertion heights of
        ' every device with the given reference.
        Dim z As Func(Of String, Double()) = Function(ref) Devices().Where(Function(b) Att(b, "REF") = ref).Select(Function(b) CType(b.InsertionPoint, Double())(2)).ToArray()
        ' With the floor at 1000, the barrier goes in 100 lower, at 900.
        Assert.Equal({900.0}, z("KTB0164CF6"))
        Assert.Equal({2275.0}, z("KTB0164ZA51"))
    End Sub

End Class
