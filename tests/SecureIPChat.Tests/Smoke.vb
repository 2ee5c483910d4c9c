Imports SecureIPChat

Public Class Smoke
    <Fact>
    Public Sub Placeholder()
        Assert.True(True)
    End Sub
End Class
