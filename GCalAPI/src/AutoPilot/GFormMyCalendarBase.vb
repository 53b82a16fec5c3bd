' Adds description, location and time-zone fields for calendars the user owns, each read and
' written directly on the page through WebPilot. The time zone wraps the preftz listbox value in a
' GTimeZone and is set back by its Zone value. A debug routine prints the listbox contents as
' array literals for pasting into code.
Namespace AutoPilot
Public MustInherit Class GFormMyCalendarBase
    Inherits GFormCalendarBase

    Public Property Description() As String
        Get
            Return wp("descriptionInput").value
        End Get
        Set(ByVal Value As String)
            wp("descriptionInput").value = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return wp("locationInput").value
        End Get
        Set(ByVal Value As String)
            wp("locationInput").value = Value
        End Set
    End Property

    Public Property Timezone() As GTimeZone
        Get
            Dim lb As mshtml.HTMLSelectElement = wp.Listboxes("preftz")
            Return New GTimeZone(lb.value)
        End Get
        Set(ByVal Value As GTimeZone)
            Dim lb As mshtml.HTMLSelectElement = wp.Listboxes("preftz")
            wp.SetListboxByValueWithEvents(lb, Value.Zone)
        End Set
    End Property

    '<summary>
    'Dumps the owner settings page's timezone listbox as array declarations to the debug output. Used for code development only. Not foolproof: don't rely on this!
    '</summary>
    Public Sub DebugDumpTimezones()

        Dim lb As mshtml.HTMLSelectElement = wp.GetElement("preftz")
        Dim opt As mshtml.HTMLOptionElement
        Dim i As Integer

        Dim s As String
        Dim offset As TimeSpan
        Dim offsets As New List(Of TimeSpan)

        Debug.Print("Private Shared _zones() as string = { _")
        ' Prints every option but the last with a trailing comma and line continuation, and the
        ' last option closes the array, so the listbox needs at least one option.
        For i = 0 To lb.options.length - 2
            opt = lb.options.item(i)
            Debug.Print("  """ & opt.value & """, _ ")
        Next i
        opt = lb.options.item(lb.options.length - 1)
        Debug.Print("  """ & opt.value & """}")
        Debug.Print("")

        Debug.Print("Private Shared _labels() as string = { _")
        For i = 0 To lb.options.length - 2
            opt = lb.options.item(i)
            Debug.Print("  """ & opt.innerText & """, _ ")
            s = opt.innerText.Substring(opt.innerText.IndexOf("(") + 1, 9)
            If s.Substring(0, 4) = "GMT)" Then offsets.Add(New TimeSpan)  ' Can't parse offset value from this GMT Africa/Monrovia, if indeed it's different from Iceland. Dunno why these aren't correct. :-(
            ' Hours come from the signed text at positions 3 to 5, and minutes are multiplied by
            ' the sign turned into plus or minus 1. So "GMT-05:30" gives TimeSpan(-5, -30, 0),
            ' which is printed as -330 minutes. A bare "GMT)" label took the zero branch above.
            If Not s.Substring(0, 4) = "GMT)" Then offsets.Add(New TimeSpan(s.Substring(3, 3), s.Substring(7, 2) * Val(s.Substring(3, 1) & "1"), 0))
        Next i
        opt = lb.options.item(lb.options.length - 1)
        s = opt.innerText.Substring(opt.innerText.IndexOf("(") + 1, 9)
        If s.Substring(0, 4) = "GMT)" Then offsets.Add(New TimeSpan)
        If Not s.Substring(0, 4) = "GMT)" Then offsets.Add(New TimeSpan(s.Substring(3, 3), s.Substring(7, 2) * Val(s.Substring(3, 1) & "1"), 0))
        Debug.Print("  """ & opt.innerText & """}")
        Debug.Print("")

        ' Offsets were collected in listbox order, so each entry matches the label at the same
        ' index.
        Debug.Print("Private Shared _offsetMinutes() as integer = { _")
        For i = 0 To offsets.Count - 2
            offset = offsets.Item(i)
            Debug.Print("  " & offset.TotalMinutes & ", _")
        Next i
        offset = offsets.Item(offsets.Count - 1)
        Debug.Print("  " & offset.TotalMinutes & "}")
        Debug.Print("")

    End Sub


End Class
End Namespace
