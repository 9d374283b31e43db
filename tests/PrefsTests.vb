Imports System.IO
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Public Class PrefsTests

    ''' <summary>
    ''' The second column holds the language name; First throws when no row matches, which fails the
    ''' test.
    ''' </summary>
    Private Shared Function LangRow(ByVal f As DlgPrefs, ByVal lang As String) As ListViewItem
        Return f.listLang.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = lang)
    End Function

    ' Picks a language as a user does: on the language tab (the list is live once shown), a click on its row.
    Private Shared Sub Pick(ByVal f As DlgPrefs, ByVal lang As String)
        f.TabCtrl.SelectedIndex = 1
        LangRow(f, lang).Selected = True
    End Sub

    <Fact>
    Public Sub ParamSavesLabelScaleLanguageAndToolbars()
        NewDrawing()
        Dim other As String = CanCADdir & "CNC_033.txt"
        ' Copies the 044 language file as 033 with its English name changed to Other, so the
        ' dialog lists a second row and the CFG then records that choice as 033.
        File.WriteAllText(other, File.ReadAllText(CanCADdir & "CNC_044.txt").Replace("00000=English", "00000=Other"))
        WhenShown(Of DlgPrefs)(Sub(f)
                                   Pick(f, "Other")
                                   ' Unchecking chkTB1 hides the first toolbar once OK is clicked,
                                   ' as asserted below.
                                   f.chkTB1.Checked = False
                                   f.edtScale.Text = "2.5"
                                   f.BtnOK.PerformClick()
                               End Sub)
        Cmd("CNC_Param")
        Assert.Equal("033", GetParam("GaltaZo.CFG", "Preferences", "Language"))
        Assert.Equal("2.5", GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
        Assert.False(CanCADmg.Toolbars.Item(0).Visible)
        ' Reopened: the saved language is marked; a scale that is not a number is not saved.
        Dim mark As String = Nothing
        WhenShown(Of DlgPrefs)(Sub(f)
                                   ' The first column of the saved language's row is marked with
                                   ' ">".
                                   mark = LangRow(f, "Other").Text
                                   f.chkTB1.Checked = True
                                   ' A non-numeric scale: OK still closes, but LabelScale keeps
                                   ' 2.5.
                                   f.edtScale.Text = "abc"
                                   f.BtnOK.PerformClick()
                               End Sub)
        Cmd("CNC_Param")
        ' Removed before the asserts so a failing assert cannot leave the extra language file
        ' behind for other tests.
        File.Delete(other)
        Assert.Equal(">", mark)
        Assert.Equal("2.5", GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
        Assert.True(CanCADmg.Toolbars.Item(0).Visible)
        ' The next run label is inserted at that scale (Other_3D.InsertRunLabel reads it).
        MakeRun("L1", "KTA", GetProdRating("KTA", 1))
        Cmd("CNC_Label")
        ' Reset to 1 before the assert so a failure does not leave 2.5 in the CFG for later tests.
        SaveParam("GaltaZo.CFG", "Preferences", "LabelScale", "1")
        Assert.Equal(2.5, ThisDrawing.ModelSpace.Cast(Of AcadEntity)().OfType(Of AcadBlockReference)().Single().XEffectiveScaleFactor)
    End Sub

    <Fact>
    Public Sub AboutLanguageLoopEnds()
        NewDrawing()
        Dim shown As Integer = 0, tab As Integer = -1
        ' The About dialog's language button opens DlgPrefs, which must start on the language tab
        ' (1); after its OK the About dialog shows again, and the second handler closes it with
        ' OK, so shown stays at 2.
        WhenShown(Of DlgAbout)(Sub(f)
                                   shown += 1
                                   WhenShown(Of DlgPrefs)(Sub(p)
                                                              tab = p.TabCtrl.SelectedIndex
                                                              Pick(p, "English")
                                                              p.BtnOK.PerformClick()
                                                          End Sub)
                                   f.BtnLang.PerformClick()
                                   ' Queued after BtnLang's click returns; if a third About dialog
                                   ' appeared, no handler would answer it and shown would not
                                   ' equal 2.
                                   WhenShown(Of DlgAbout)(Sub(g)
                                                              shown += 1
                                                              g.BtnOK.PerformClick()
                                                          End Sub)
                               End Sub)
        Cmd("CNC_About")
        Assert.Equal(1, tab)
        Assert.Equal(2, shown)
        Assert.Equal(1, DlgRet)
    End Sub

    <Fact>
    Public Sub ViewSOSendsTheVpointCommand()
        NewDrawing()
        Cmd("CNC_ViewSO")
        Assert.Equal("._vpoint -0.7,-0.7,0.3 ", ThisDrawing.SentCommands.Last())
    End Sub

    ' Message 15 names the help file: the help items are enabled only when it is there and not empty.
    <Fact>
    Public Sub HelpItemsFollowTheHelpFile()
        NewDrawing()
        ' The help file's name comes from message 15 and is looked up in CanCADdir.
        Dim hlp As String = CanCADdir & GetMsg(15)
        Assert.False(MenuItem("ID_HelpInd").Enable)
        ' An empty file keeps the items disabled and one byte enables them; LoadLanguage(44)
        ' applies the rule again after each write.
        File.WriteAllText(hlp, "")
        LoadLanguage(44)
        Assert.False(MenuItem("ID_HelpInd").Enable)
        File.WriteAllText(hlp, "x")
        LoadLanguage(44)
        Assert.True(MenuItem("ID_Help").Enable And MenuItem("ID_HelpInd").Enable And MenuItem("ID_HelpTut").Enable)
        ' Both help commands run while the file exists; the test only needs them to finish without
        ' error.
        Cmd("CNC_Help1")
        Cmd("CNC_Help2")
        File.Delete(hlp)
    End Sub

    <Fact>
    Public Sub SwitchingDrawingsReloadsTheirRunAndMenuStates()
        NewDrawing()
        Dim first = AcadApp.DocumentManager.MdiActiveDocument
        MakeRun("S1", "KTA", GetProdRating("KTA", 1))
        Assert.True(MenuItem("ID_Straight").Enable)
        ' Adding a document makes it active; its empty current run disables the device items, and
        ' making the first one active again reloads S1.
        AcadApp.DocumentManager.Add("")
        Assert.Equal("", CurrentRun(0))
        Assert.False(MenuItem("ID_Straight").Enable)
        AcadApp.DocumentManager.MdiActiveDocument = first
        Assert.Equal("S1", CurrentRun(0))
        Assert.True(MenuItem("ID_Straight").Enable)
    End Sub

End Class
