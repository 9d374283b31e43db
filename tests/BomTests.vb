Imports System.IO

' Bill of materials: CNC_BOM to a CSV file or a layout table, CNC_EditBOM on a line of that table.
Public Class BomTests

    ' A new drawing with a KTA 1600 A run A holding straights of 3000, 3000 and 2000 and an elbow.
    Private Shared Sub RunWithDevices()
        NewDrawing()
        MakeRun("A", "KTA", 1600)
        For Each l As String In {"3000", "3000", "2000"}
            WhenShown(Of DlgStraight)(Sub(d)
                                          d.CbDims.SelectedIndex = 1      ' a custom length
                                          d.EdtLength1.Text = l
                                          d.BtnOK.PerformClick()
                                      End Sub)
            Cmd("CNC_Straight", "0,0,0", "1000,0,0")
        Next
        WhenShown(Of DlgDirChg)(Sub(d) d.BtnOK.PerformClick())
        Cmd("CNC_Elbow", "9000,0,0", "10000,0,0")
    End Sub

    ' CNC_BOM with the dialog set to an output (0 = the CSV file); the save-file dialog, if it shows,
    ' gets the file name typed and Save clicked.
    Private Shared Sub Bom(ByVal output As Integer, Optional ByVal file As String = Nothing)
        WhenShown(Of DlgBOM)(Sub(d)
                                 d.CbLayout.SelectedIndex = output
                                 If file IsNot Nothing Then WhenShown(Of Form)(Sub(f)
                                                                                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                                                                   f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                                                                               End Sub, Function(f) f.GetType().Name = "DialogForm")
                                 d.BtnOK.PerformClick()
                             End Sub)
        Cmd("CNC_BOM")
    End Sub

    <Fact>
    Public Sub BomToAFileHasOneRowPerReferenceAndDimension()
        RunWithDevices()
        Dim file As String = Path.Combine(Path.GetTempPath(), "bom" & Guid.NewGuid().ToString("N") & ".CSV")
        Bom(0, file)
        Dim rows As String() = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        ' Numbered from the last device inserted; the two 3000 straights make one row.
        Assert.Equal({"Pos.;Qty;Reference;Dimensions;Comment",
                      "A.1;1;KTA1600LP3A2;;",
                      "A.2;1;KTA1600ET320;l=2000;",
                      "A.3;2;KTA1600ET33D;l=3000;"}, rows)
    End Sub

    <Fact>
    Public Sub EditBomChangesTheLineAndItsDevices()
        RunWithDevices()
        WhenShown(Of DlgSetup)(Sub(f)
                                   f.CbLayout.SelectedIndex = 0
                                   f.CbSize.SelectedIndex = 1
                                   f.BtnOK.PerformClick()
                               End Sub)
        Cmd("CNC_Cart")
        Bom(1)
        ' The table: a header and one BOMLine a row, and the devices numbered after their rows.
        Dim lines As List(Of AcadBlockReference) = ThisDrawing.Blocks.Item("BOM_A").OfType(Of AcadBlockReference)().ToList()
        Assert.Equal({"Pos.", "A.1", "A.2", "A.3"}, lines.Select(Function(l) Att(l, "POS")))
        Assert.Equal({"3", "3", "2", "1"}, Devices().Select(Function(d) Att(d, "POS")))
        Assert.Equal("._-insert BOM_A" & vbLf & "_s 1 _r 0 ", ThisDrawing.SentCommands.Last())
        ' The user places the table as the sent -insert lets him, then picks its line A.3.
        ThisDrawing.PaperSpace.InsertBlock(New Double() {250, 100, 0}, "BOM_A", 1, 1, 1, 0)
        WhenShown(Of DlgEditBOM)(Sub(d)
                                     d.EdtCom.Text = "Fire wall"
                                     d.BtnOK.PerformClick()
                                 End Sub)
        Cmd("CNC_EditBOM", "300,90.5")                  ' rows 3.5 high from 100 down
        Assert.Equal("Fire wall", Att(lines(3), "COM"))
        Assert.Equal({"Fire wall", "Fire wall", "", ""}, Devices().Select(Function(d) Att(d, "COM").Trim()))
    End Sub

    <Fact>
    Public Sub MovingALineRenumbersTheTableAndTheDevices()
        RunWithDevices()
        Bom(1)
        ThisDrawing.PaperSpace.InsertBlock(New Double() {250, 100, 0}, "BOM_A", 1, 1, 1, 0)
        Dim pos As String = Nothing
        WhenShown(Of DlgEditBOM)(Sub(d)
                                     d.BtnMove.PerformClick()
                                     pos = d.EdtPos.Text
                                     d.BtnCancel.PerformClick()
                                 End Sub)
        Cmd("CNC_EditBOM", "300,90.5", "300,97.5")      ' line A.3 moved to line A.1
        Assert.Equal("A.1", pos)
        ' From the top down the rows read A.1 (the 3000 straights), A.2, A.3 again.
        Dim rows As IEnumerable(Of AcadBlockReference) = ThisDrawing.Blocks.Item("BOM_A").OfType(Of AcadBlockReference)().OrderBy(Function(l) -CType(l.InsertionPoint, Double())(1))
        Assert.Equal({"Pos.", "A.1", "A.2", "A.3"}, rows.Select(Function(l) Att(l, "POS")))
        Assert.Equal({"Reference", "KTA1600ET33D", "KTA1600LP3A2", "KTA1600ET320"}, rows.Select(Function(l) Att(l, "REF")))
        Assert.Equal({"1", "1", "3", "2"}, Devices().Select(Function(d) Att(d, "POS")))
    End Sub

End Class
