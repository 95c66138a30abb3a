Public Class Smoke
    <Xunit.Fact> Public Sub Runs()
        Xunit.Assert.True(True)
    End Sub
End Class
