Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Public Class StartTests

    <Fact>
    Public Sub InitPutsTheMenuInTheMenuBarWithItsStates()
        NewDrawing()
        Dim bar As AcadMenuBar = CType(AcadApp.AcadApplication, AcadApplication).MenuBar
        Assert.Equal("ID_CNC", bar.Item(bar.Count - 2).TagString)
        Assert.True(MenuItem("ID_NewRun").Enable)
        ' No run is current yet, so the device items are disabled.
        Assert.False(MenuItem("ID_Straight").Enable)
    End Sub

End Class
