Public Class CatalogueTests

    <Fact>
    Public Sub ExecuteReachesTheProductTable()
        KVar = Nothing : Execute("KTA_Profiles")
        Assert.Equal(800, KVar(0))
        Assert.Equal(27, UBound(KVar) + 1)
        ' "new" is dropped from the product code: KSAnew reaches Cat_KS's KSA table.
        KVar = Nothing : Execute("KSAnew_Profiles")
        Assert.Equal(100, KVar(0))
        ' A product without a catalogue procedure leaves KVar as it was.
        KVar = 5 : Execute("KHF_Profiles")
        Assert.Equal(5, KVar)
    End Sub

End Class
