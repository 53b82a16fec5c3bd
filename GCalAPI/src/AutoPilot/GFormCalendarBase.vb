' Exposes a calendar's name field and Cancel button through the inherited WebPilot, choosing the
' name input by whether the page has an override-name field.
Namespace AutoPilot
Public Class GFormCalendarBase
    Inherits GFormBase

    Public Function IsSubscribedCalendar() As Boolean
        Return Not (wp.GetInputElementByName("overrideNameInput") Is Nothing)
    End Function

    ''' <summary>
    ''' Re-checks the page on every call, so Name follows whichever input the current page shows.
    ''' </summary>
    Private Function nameTextbox() As mshtml.HTMLTextAreaElement
        If IsSubscribedCalendar() Then
            Return wp.GetInputElementByName("overrideNameInput")
        Else
            Return wp.GetInputElementByName("cnInput")
        End If
    End Function

    Public Property Name() As String
        Get
            Return nameTextbox.value
        End Get
        Set(ByVal Value As String)
            nameTextbox.value = Value
        End Set
    End Property

    Public Sub Cancel()
        wp.PressButton("Cancel", False)
    End Sub

End Class
End Namespace
