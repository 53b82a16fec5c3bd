''' <summary>
''' Checks that Timeout raises TimeoutException only once its deadline passes and states the limit
''' in seconds (50 ms reads 0.05), while a -1 limit never expires.
''' </summary>
Public Class TimeoutTests

    <Fact>
    Public Sub ThrowsOnlyOnceItsDeadlineHasPassed()
        Dim lTimer As New Timeout("Loading", 50)
        lTimer.Check()
        Threading.Thread.Sleep(100)
        Dim ex = Assert.Throws(Of TimeoutException)(Sub() lTimer.Check())
        Assert.Equal("Loading timed out after 0.05 second(s).", ex.Message)

        Dim lNever As New Timeout("Forever", -1)
        Threading.Thread.Sleep(20)
        Assert.False(lNever.TimedOut)
        lNever.Check()
    End Sub

End Class
