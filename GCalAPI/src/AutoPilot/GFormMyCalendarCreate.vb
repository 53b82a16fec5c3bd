' Adds a Create action that presses the Create Calendar button.
Namespace AutoPilot
Public Class GFormMyCalendarCreate
    Inherits GFormMyCalendarBase

    Public Function Create() As String
        wp.PressButton("Create Calendar", False)
    End Function

End Class
End Namespace
