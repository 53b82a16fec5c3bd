' Converts between Google Calendar color numbers and packed RGB integers using a fixed table in
' which each entry's position is its color number. Instances are created either directly from an
' index or from a color that is looked up in the table. The ColorIndex setter enforces the range 1
' to 21, and every path, including the constructor, goes through it.
Imports System

Public Class GCalendarColor

    Private _colorIndex As Integer

    ''' <summary>
    ''' Slot 0 holds -1 so that positions 1 to 21 line up with the color numbers. RGB puts red in
    ''' the low byte, so RGB(204, 51, 51) is 204 + 51*256 + 51*65536.
    ''' </summary>
    Private Shared _validColors() As Integer = _
        {-1, _
        RGB(204, 51, 51), RGB(221, 68, 119), RGB(153, 68, 153), RGB(102, 51, 204), _
        RGB(51, 102, 153), RGB(51, 102, 204), RGB(34, 170, 153), RGB(50, 146, 98), _
        RGB(16, 150, 24), RGB(102, 170, 0), RGB(170, 170, 17), RGB(214, 174, 0), _
        RGB(238, 136, 0), RGB(221, 85, 17), RGB(168, 112, 112), RGB(140, 109, 140), _
        RGB(98, 116, 135), RGB(112, 131, 168), RGB(92, 141, 135), RGB(137, 137, 81), _
        RGB(176, 139, 89)}

    Sub New(ByVal colorIndex As Integer)
        ' Assigns through the property rather than the field, so an out-of-range index throws here
        ' as well.
        Me.ColorIndex = colorIndex
    End Sub

    '''Converts ARGB values to a valid Google Calendar color, if possible.
    '''<exception cref="ArgumentOutOfRangeException"></exception>
    Public Shared Function ConvertRGB(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As GCalendarColor
        Dim index As Integer = Array.IndexOf(_validColors, RGB(red, green, blue))
        ' IndexOf returns -1 when nothing matches. Slot 0 cannot match because RGB of three bytes
        ' is never negative, so this test rejects only unknown colors.
        If index < 1 Then
            Throw New ArgumentOutOfRangeException
        End If
        Return New GCalendarColor(index)
    End Function

    '''Converts a RGB color to a valid Google Calendar color, if possible. 
    '''See also <see cref="Information.RGB"/>.
    '''<exception cref="ArgumentOutOfRangeException"></exception>
    Public Shared Function ConvertColor(ByVal color As Integer)
        ' Only an exact integer match is found; a color that is off by one in any channel throws.
        Dim index As Integer = Array.IndexOf(_validColors, color)
        If index < 1 Then
            Throw New ArgumentOutOfRangeException("color", _
                        "Did not find a matching known Google Calendar color.")
        End If
        Return New GCalendarColor(index)

    End Function


    Public Property ColorIndex() As Integer
        Get
            Return _colorIndex
        End Get
        Set(ByVal value As Integer)
            ' These bounds cover the 21 real entries after the placeholder, so asRGB never reads
            ' slot 0 or past the end.
            If value < 1 Or value > 21 Then
                Throw New ArgumentOutOfRangeException( _
                            "value", "Color index must be between 1 and 21")
            End If
            _colorIndex = value
        End Set
    End Property


    Public Function asRGB() As Integer
        ' For example, index 1 returns the first table entry, RGB(204, 51, 51).
        Return _validColors(_colorIndex)
    End Function
End Class
