''' <summary>
''' Checks that user-visible texts read as wording, not as raw keys: every text of the new-run
''' dialog, gathered recursively, and every label of the first menu must not start with MSG, and
''' computed product names must not be empty.
''' </summary>
Public Class LanguageTests

    Private Shared Function Texts(ByVal c As Control) As IEnumerable(Of String)
        ' Depth-first order: the control's own text comes first, then each child's texts in turn,
        ' so nested panels are covered.
        Return {c.Text}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf Texts))
    End Function

    <Fact>
    Public Sub DialogsMenusAndComputedMessagesReadAsText()
        NewDrawing()
        Dim shown As String() = Nothing
        WhenShown(Of DlgNewRun)(Sub(f)
                                    shown = Texts(f).ToArray()
                                    f.BtnCancel.PerformClick()
                                End Sub)
        Cmd("CNC_Run")
        Assert.NotEmpty(shown)
        Assert.DoesNotContain(shown, Function(s) s.TrimStart().StartsWith("MSG"))
        Assert.DoesNotContain(CanCADmg.Menus.Item(0).Cast(Of AcadPopupMenuItem)(), Function(i) i.Label.TrimStart().StartsWith("MSG"))
        ' Product names are computed: GetMsg(611 + i), one a product of GetProdName's list.
        For i As Short = 0 To 8
            Assert.NotEqual("", GetMsg(611 + i))
        Next
    End Sub

End Class
