Imports MedicsCommonLibrary
Imports Xunit

Public Class CommonLibraryTests
    <Fact>
    Public Sub StringToIntegerParses()
        Assert.Equal(42, CommonCodeClass.StringToInteger("42"))
    End Sub
End Class
