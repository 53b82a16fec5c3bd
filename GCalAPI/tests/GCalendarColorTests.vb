''' <summary>
''' Checks the palette mapping both ways at its first and last entries, and that unmatched colours
''' and indexes outside 1 to 21 raise ArgumentOutOfRangeException.
''' </summary>
Public Class GCalendarColorTests

    <Fact>
    Public Sub ConvertsBetweenPaletteIndexAndRGB()
        Assert.Equal(1, GCalendarColor.ConvertRGB(204, 51, 51).ColorIndex)
        Assert.Equal(RGB(204, 51, 51), New GCalendarColor(1).asRGB())
        Assert.Equal(21, GCalendarColor.ConvertColor(RGB(176, 139, 89)).ColorIndex)
    End Sub

    <Fact>
    Public Sub RejectsColorsAndIndexesOutsideThePalette()
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() GCalendarColor.ConvertRGB(1, 2, 3))
        ' -1 fills slot 0 of the table and must not be taken for a colour.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() GCalendarColor.ConvertColor(-1))
        ' 0 and 22 lie just outside the range the ColorIndex setter accepts.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New GCalendarColor(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New GCalendarColor(22))
    End Sub

End Class
