Imports Altevia.TaxEngine.pbInterfaces2
Imports Xunit

Public Class InterfacesTests
    <Fact>
    Public Sub ErrorCodesCountFrom1001()
        Assert.Equal(1027, CInt(pbError.CantConvertArgumentToBoolean))
    End Sub
End Class
