Imports Xunit

Public Class BuildTests
    <Fact>
    Public Sub LibraryLoads()
        Assert.Equal("RenleTro", GetType(RenleTro.Placeholder).Assembly.GetName().Name)
    End Sub
End Class
