Imports LOG

Public Class LogTests
    <Fact>
    Public Sub Placeholder()
        Assert.Equal(5, CInt(LogType.LOG_TYPE_PA))
    End Sub
End Class
