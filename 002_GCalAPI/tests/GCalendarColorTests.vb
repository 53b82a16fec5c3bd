Public Class GCalendarColorTests

    <Fact>
    Public Sub ConvertsBetweenPaletteIndexAndRGB()
        Assert.Equal(2, GCalendarColor.ConvertRGB(221, 68, 119).ColorIndex)
        Assert.Equal(21, GCalendarColor.ConvertColor(RGB(176, 139, 89)).ColorIndex)
        Assert.Equal(RGB(102, 51, 204), New GCalendarColor(4).asRGB())
    End Sub

    <Fact>
    Public Sub RejectsColorsAndIndexesOutsideThePalette()
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() GCalendarColor.ConvertRGB(1, 2, 3))
        ' -1 fills slot 0 of the table and must not be taken for a colour.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() GCalendarColor.ConvertColor(-1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New GCalendarColor(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New GCalendarColor(22))
    End Sub

End Class
