''' <summary>
''' Drives run management through dialogs and commands: CNC_Run creates a run, writes it as a "Run"
''' xrecord and makes it current, CNC_Runs deletes one along with its property record, current-run
''' record and label, and CNC_Label inserts a run label and sends copy and paste commands. The
''' asserts pair GetXRecord returning 0S with a record that was read and 3S with one that is gone.
''' Whether ID_Straight is enabled shows whether devices can be drawn for the current run's product
''' and rating.
''' </summary>
Public Class RunTests

    <Fact>
    Public Sub RunCreatesTheCurrentRunAndEnablesTheDevices()
        NewDrawing()
        WhenShown(Of DlgNewRun)(Sub(d)
                                    d.EdtName.Text = "Main"
                                    ' Product and rating are picked by text, not by index, so list
                                    ' order does not matter; Val takes the leading number of each
                                    ' rating entry.
                                    d.CbProduct.SelectedIndex = d.CbProduct.Items.Cast(Of String)().ToList().FindIndex(Function(s) s.StartsWith("KTA"))
                                    d.CbRating.SelectedIndex = d.CbRating.Items.Cast(Of String)().ToList().FindIndex(Function(s) Val(s) = 1600)
                                    d.BtnOK.PerformClick()
                                End Sub)
        Cmd("CNC_Run")
        Dim rec As Object = Nothing
        Assert.Equal(0S, GetXRecord("Run", "Main", rec))
        ' Fields in stored order: name, product and rating (kept as a Short) come first, and the
        ' last field is the run's name prefixed with L_.
        Assert.Equal(New Object() {"Main", "KTA", 1600S, 4S, 1S, "", "L_Main"}, CType(rec, Object()))
        Assert.Equal("Main", CurrentRun(0))
        Assert.True(MenuItem("ID_Straight").Enable)
    End Sub

    ' A refused duplicate name leaves the existing run and its properties as they were.
    <Fact>
    Public Sub ADuplicateRunNameIsRefused()
        NewDrawing()
        MakeRun("Main", "KSAnew", 400S)
        SetProp("Main", "KS_STEP", 0S)
        WhenShown(Of DlgNewRun)(Sub(d)
                                    d.EdtName.Text = "Main"
                                    d.CbProduct.SelectedIndex = 2
                                    ' Queued before the click to answer the refusal message, since
                                    ' the name Main already exists.
                                    AnswerMsgBox("OK")
                                    d.BtnOK.PerformClick()
                                    ' The refused OK leaves the dialog open, so Cancel closes it
                                    ' without a new run.
                                    d.BtnCancel.PerformClick()
                                End Sub)
        Cmd("CNC_Run")
        Dim rec As Object = Nothing
        GetXRecord("Run", "Main", rec)
        Assert.Equal("KSAnew", rec(1))
        ' KS_STEP is still present, so the refusal left the existing run's properties untouched.
        Assert.True(GetProp("Main", "KS_STEP", rec))
    End Sub

    <Fact>
    Public Sub RunsDeletesARunWithItsRecordsAndLabel()
        Dim doc As AcadDocument = NewDrawing()
        MakeRun("Old", "KSAnew", 400S)
        SetProp("Old", "KS_STEP", 0S)
        InsertRunLabel("Old")
        WhenShown(Of DlgRuns)(Sub(d)
                                  d.ListRun.Items(0).Selected = True
                                  ' Answers the delete confirmation with Yes; OK then closes
                                  ' DlgRuns.
                                  AnswerMsgBox("Yes")
                                  d.BtnDel.PerformClick()
                                  d.BtnOK.PerformClick()
                              End Sub)
        Cmd("CNC_Runs")
        Dim rec As Object = Nothing
        Assert.Equal(3S, GetXRecord("Run", "Old", rec))
        Assert.Equal(3S, GetXRecord("RunProp", "Old", rec))
        Assert.Equal(3S, GetXRecord("Current", "Run", rec))
        ' The label from InsertRunLabel is removed with the run, leaving model space empty.
        Assert.Empty(doc.ModelSpace.Cast(Of AcadEntity)())
        Assert.False(MenuItem("ID_Straight").Enable)
    End Sub

    <Fact>
    Public Sub LabelInsertsTheRunLabelWithTheRunsAttributes()
        Dim doc As AcadDocument = NewDrawing()
        MakeRun("Main", "KTA", 1600S)
        Cmd("CNC_Label")
        Dim lbl As AcadBlockReference = doc.ModelSpace.Cast(Of AcadEntity)().OfType(Of AcadBlockReference)().Single()
        Assert.Equal("RunLabel", lbl.Name)
        Dim atts As Dictionary(Of String, String) = CType(lbl.GetAttributes(), Object()).Cast(Of AcadAttributeReference)().ToDictionary(Function(a) a.TagString, Function(a) a.TextString)
        Assert.Equal("Main", atts("RUN"))
        Assert.Equal("KTA", atts("PRODUCT"))
        Assert.Equal("1600 A", atts("RATING"))
        ' The label is copied by handle with base point -1000000,-1000000,0, and pasteclip is the
        ' last command sent.
        Assert.Contains(doc.SentCommands, Function(c) c.StartsWith("._copybase -1000000,-1000000,0 (handent """ & lbl.Handle & """)"))
        Assert.Equal("._pasteclip ", doc.SentCommands.Last())
    End Sub

    ' SetRun's rule: the device items are enabled only for a rating the catalogue offers (a stored KT
    ' 1200 is read as 1250).
    <Fact>
    Public Sub ARatingNotInTheCatalogueLeavesTheDevicesDisabled()
        NewDrawing()
        ' 1300 is not in the catalogue: the run still becomes current, but devices stay disabled.
        MakeRun("Odd", "KTA", 1300S)
        Assert.Equal("Odd", CurrentRun(0))
        Assert.False(MenuItem("ID_Straight").Enable)
        MakeRun("Old", "KTA", 1200S)
        ' Index 2 of the current run record holds the rating.
        Assert.Equal(1250S, CurrentRun(2))
        Assert.True(MenuItem("ID_Straight").Enable)
    End Sub

End Class
