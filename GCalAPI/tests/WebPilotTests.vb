''' <summary>
''' Exercises WebPilot helpers on a fresh instance with no page loaded. Waits poll a callback until
''' it is True or the DOM timeout passes, handing Settings.DoEventsCallback the milliseconds left,
''' while WaitForPageLoaded takes its own limit. The list box and checkbox helpers run against
''' minimal mshtml element classes.
''' </summary>
Public Class WebPilotTests

    Private Class FakeSelect
        Implements mshtml.HTMLSelectElement
        Public Property options As Object Implements mshtml.HTMLSelectElement.options
        ''' <summary>
        ''' Starting at -1, no option counts as selected until a helper sets selectedIndex.
        ''' </summary>
        Public Property selectedIndex As Integer = -1 Implements mshtml.HTMLSelectElement.selectedIndex
        Public ReadOnly Property value As String Implements mshtml.HTMLSelectElement.value
        Public Function FireEvent(ByVal eventName As String) As Boolean Implements mshtml.HTMLSelectElement.FireEvent
            Return True
        End Function
    End Class

    Private Class FakeCheckbox
        Implements mshtml.HTMLInputElement
        ''' <summary>
        ''' Clicks counts calls so the test can tell a skipped click from a needed one, and click
        ''' flips checked as a real checkbox would.
        ''' </summary>
        Public Clicks As Integer
        Public Property checked As Boolean Implements mshtml.HTMLInputElement.checked
        Public Property value As String Implements mshtml.HTMLInputElement.value
        Public Sub click() Implements mshtml.HTMLInputElement.click
            Clicks += 1
            checked = Not checked
        End Sub
        Public Function FireEvent(ByVal eventName As String) As Boolean Implements mshtml.HTMLInputElement.FireEvent
            Return True
        End Function
    End Class

    <Fact>
    Public Sub WaitForTrueReturnsOnceTheCallbackIsTrueAndTimesOutOtherwise()
        Dim wp As New WebPilot()
        wp.DOMTimeoutMilliseconds = 200
        Dim calls As Integer = 0
        ' The callback is true only on its third call, so WaitForTrue must poll repeatedly and
        ' stop right there.
        wp.WaitForTrue(Function()
                           calls += 1
                           Return calls = 3
                       End Function)
        Assert.Equal(3, calls)
        Assert.Throws(Of TimeoutException)(Sub() wp.WaitForTrue(Function() False))
    End Sub

    <Fact>
    Public Sub WaitsHandTheDoEventsCallbackTheMillisecondsLeft()
        Dim wp As New WebPilot()
        wp.DOMTimeoutMilliseconds = 1000
        Dim left As New List(Of Integer)
        ' DoEventsCallback lives in shared Settings, so it is cleared in Finally to keep it from
        ' other tests.
        Settings.DoEventsCallback = Sub(ms) left.Add(ms)
        Try
            wp.WaitForTrue(Function() left.Count = 3)
        Finally
            Settings.DoEventsCallback = Nothing
        End Try
        Assert.Equal(3, left.Count)
        ' Each value is the time left, so it must stay between 0 and the 1000 ms limit.
        Assert.All(left, Sub(ms) Assert.InRange(ms, 0, 1000))
    End Sub

    <Fact>
    Public Sub WaitForPageLoadedIsBoundByTheGivenTimeout()
        Dim wp As New WebPilot()
        ' The 50 ms passed here sets the limit, and with no page loading the wait expires.
        Dim ex = Assert.Throws(Of TimeoutException)(Sub() wp.WaitForPageLoaded(50))
        Assert.Equal("Waiting for page to load timed out after 0.05 second(s).", ex.Message)
    End Sub

    <Fact>
    Public Sub ShowingTheDebugFormAgainKeepsTheBrowserUsable()
        Dim wp As New WebPilot()
        wp.ShowDebugForm()
        wp.ShowDebugForm()
        Assert.False(wp.WebBrowser.IsDisposed)
        Assert.True(wp.WebBrowser.Parent.Visible)
        wp.WebBrowser.FindForm().Close()
    End Sub

    <Fact>
    Public Sub URLEscapeEncodesForAQueryString()
        ' A space becomes + and & becomes %26, as a query-string value needs.
        Assert.Equal("my+cal%26co", WebPilot.URLEscape("my cal&co"))
    End Sub

    <Fact>
    Public Sub SelectsTheListBoxOptionByTextOrValue()
        Dim wp As New WebPilot()
        Dim lb As New FakeSelect With {.options = {New With {.text = "(GMT) London", .value = "Europe/London"},
                                                   New With {.text = "(GMT+01:00) Paris", .value = "Europe/Paris"}}}
        wp.SetListBoxByText(lb, "(GMT+01:00) Paris")
        Assert.Equal(1, lb.selectedIndex)
        wp.SetListBoxByValue(lb, "Europe/London")
        Assert.Equal(0, lb.selectedIndex)
        ' Text and value are matched separately, so a value given as text, or in the wrong case,
        ' finds no option.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() wp.SetListBoxByText(lb, "Europe/London"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() wp.SetListBoxByValue(lb, "europe/london"))
    End Sub

    <Fact>
    Public Sub ClicksACheckboxOnlyWhenItsStateMustChange()
        Dim wp As New WebPilot()
        Dim box As New FakeCheckbox
        ' The box starts unchecked, so no click is made; turning it on takes exactly one click.
        wp.SetCheckboxWithEvents(box, False)
        Assert.Equal(0, box.Clicks)
        wp.SetCheckboxWithEvents(box, True)
        Assert.Equal(1, box.Clicks)
        Assert.True(box.checked)
    End Sub

End Class
