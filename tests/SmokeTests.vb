Imports Xunit
Imports CommonLibrary

Public Class SmokeTests
    <Fact>
    Public Sub TableListCountsFromZero()
        Assert.Equal(21, CInt(TableList.SoftwarePcT))
    End Sub
End Class
