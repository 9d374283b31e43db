''' <summary>
''' Drives CNC_Cart and CNC_EditCart through their dialogs on a fresh drawing, then reads back the
''' active or named paper-space layout. Cart fills DlgSetup before the command runs. Template, Att
''' and Views read the layout's block: the single block reference is the sheet template, its
''' attributes are the title-block fields, and the viewports on layer BKG_VIEW are the drawing
''' frames. Because Template uses Single, each layout must hold exactly one block reference, so a
''' leftover or missing template fails every check built on it.
''' </summary>
Public Class SheetTests

    ' CNC_Cart with the dialog set to a layout (0 = a new one), a size (0 = A4 ... 4 = A0) and an orientation.
    Private Shared Sub Cart(ByVal layout As Integer, ByVal size As Integer, ByVal landscape As Boolean)
        WhenShown(Of DlgSetup)(Sub(f)
                                   f.CbLayout.SelectedIndex = layout
                                   f.CbSize.SelectedIndex = size
                                   If landscape Then f.OptOrientH.Checked = True Else f.OptOrientV.Checked = True
                                   f.BtnOK.PerformClick()
                               End Sub)
        Cmd("CNC_Cart")
    End Sub

    Private Shared Function Template(ByVal lay As AcadLayout) As AcadBlockReference
        Return lay.Block.Cast(Of AcadEntity)().OfType(Of AcadBlockReference)().Single()
    End Function

    Private Shared Function Att(ByVal lay As AcadLayout, ByVal tag As String) As AcadAttributeReference
        ' GetAttributes returns a variant array, so it is cast to Object() first; Single fails the
        ' test if the tag is missing or appears twice.
        Return CType(Template(lay).GetAttributes(), Object()).Cast(Of AcadAttributeReference)().Single(Function(a) a.TagString = tag)
    End Function

    Private Shared Function Views(ByVal lay As AcadLayout) As AcadPViewport()
        ' Viewports on other layers are not counted, so Single() in the tests checks that exactly
        ' one frame viewport exists.
        Return lay.Block.Cast(Of AcadEntity)().OfType(Of AcadPViewport)().Where(Function(v) v.Layer = "BKG_VIEW").ToArray()
    End Function

    <Fact>
    Public Sub CartMakesANewSheetWithItsTemplateAndViewport()
        NewDrawing()
        Cart(0, 1, True)
        Dim lay As AcadLayout = ThisDrawing.ActiveLayout
        Assert.Equal("Layout2", lay.Name)
        Assert.Equal("A3", lay.CanonicalMediaName)
        Assert.Equal(AcPlotRotation.ac90degrees, lay.PlotRotation)
        ' The name joins the size (A3), h for landscape and Standard; the portrait A2 sheet below
        ' gives A2vStandard.
        Assert.Equal("A3hStandard", Template(lay).Name)
        ' The viewport covers the template's BKG_VIEW frame (10 mm inside the 420 x 297 sheet).
        Dim v As AcadPViewport = Views(lay).Single()
        ' The centre is half of 420 x 297, and the width is 420 minus 10 mm on each side.
        Assert.Equal({210.0, 148.5, 0.0}, v.Center)
        Assert.Equal(400, v.Width)
    End Sub

    <Fact>
    Public Sub CartOnASheetReplacesItsTemplateAndViewportKeepingItsFields()
        NewDrawing()
        Cart(0, 1, True)
        Att(ThisDrawing.ActiveLayout, "NUPAGE").TextString = "3"
        ' A nonzero layout index reworks an existing sheet, so the name stays Layout2 and
        ' Template's Single proves the old template was replaced.
        Cart(2, 2, False)
        Dim lay As AcadLayout = ThisDrawing.ActiveLayout
        Assert.Equal("Layout2", lay.Name)
        Assert.Equal("A2vStandard", Template(lay).Name)
        ' A2 portrait is 594 mm high, and 594 minus 10 mm at top and bottom gives 574.
        Assert.Equal(574, Views(lay).Single().Height)
        Assert.Equal("3", Att(lay, "NUPAGE").TextString)
    End Sub

    <Fact>
    Public Sub EditCartWritesTheTitleBlockAndARevision()
        NewDrawing()
        Cart(0, 1, True)
        ' A second new sheet, A4 portrait, becomes Layout3 and stays active, so CNC_EditCart
        ' writes to it.
        Cart(0, 0, False)
        WhenShown(Of DlgStamp)(Sub(f)
                                   f.EdtF1.Text = "Busbar layout"
                                   f.EdtNum.Text = "2"
                                   f.CbScale.Text = "1:75"
                                   ' The DlgRev handler is set inside the DlgStamp one, before
                                   ' BtnRev is clicked, so it is ready when that button opens the
                                   ' revision dialog.
                                   WhenShown(Of DlgRev)(Sub(r)
                                                            r.EdtModif.Text = "First issue"
                                                            r.BtnOK.PerformClick()
                                                        End Sub)
                                   f.BtnRev.PerformClick()
                                   f.BtnOK.PerformClick()
                               End Sub)
        Cmd("CNC_EditCart")
        Dim a4 As AcadLayout = ThisDrawing.Layouts.Item("Layout3"), a3 As AcadLayout = ThisDrawing.Layouts.Item("Layout2")
        Assert.Equal("2", Att(a4, "NUPAGE").TextString)
        Assert.Equal("1:75", Att(a4, "ECHELLE").TextString)
        ' A scale of "1:75" becomes the viewport's CustomScale of 1/75, compared to 9 decimal
        ' places.
        Assert.Equal(1 / 75, Views(a4).Single().CustomScale, 9)
        ' The first revision takes index A, with its text in MO0 and the login name in DE0.
        Assert.Equal("A", Att(a4, "IN0").TextString)
        Assert.Equal("First issue", Att(a4, "MO0").TextString)
        Assert.Equal(ThisDrawing.GetVariable("LOGINNAME"), Att(a4, "DE0").TextString)
        ' The title and the revisions are shared by every sheet; the page number is the sheet's own.
        Assert.Equal("Busbar layout", Att(a3, "LIBFOLO1").TextString)
        Assert.Equal("First issue", Att(a3, "MO0").TextString)
        ' Layout2's page number stays empty because only the edited sheet receives NUPAGE.
        Assert.Equal("", Att(a3, "NUPAGE").TextString)
    End Sub

End Class
