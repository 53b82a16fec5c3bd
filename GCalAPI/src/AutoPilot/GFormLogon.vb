' Drives the calendar sign-in page: it navigates there, fills the Email, Passwd and
' PersistentCookie inputs through WebPilot, and submits. Callers set the properties before calling
' Submit, which then waits for the next page to load.
Namespace AutoPilot
Public Class GFormLogon
    Inherits GFormBase

    Private Const LOGON_FORM_URL As String = "http://www.google.com/calendar"

    Public Sub OpenLogonPage()
        wp.Navigate(LOGON_FORM_URL, Settings.Timeout)
    End Sub

    ''' <summary>
    ''' Shared so GFormBase can test any WebPilot. Both URL checks must pass, meaning a sign-in page
    ''' set to return to the calendar.
    ''' </summary>
    Public Shared Function IsShowingLogonForm(ByVal wp As WebPilot)
        Dim url As String = wp.WebBrowser.Url.ToString

        If Not url.Contains("https://www.google.com/accounts/ServiceLogin") Then Return False
        If Not url.Contains("continue=http://www.google.com/calendar") Then Return False

        Return True
    End Function

    Public Property UserEmail() As String
        Get
            Return wp("Email").value
        End Get
        Set(ByVal Value As String)
            wp("Email").value = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return wp("Passwd").value
        End Get
        Set(ByVal Value As String)
            wp("Passwd").value = Value
        End Set
    End Property

    Public Property RememberMe() As Boolean
        Get
            Return wp.GetInputElementByName("PersistentCookie").checked
        End Get
        Set(ByVal Value As Boolean)
            wp.SetCheckboxWithEvents(wp.GetInputElementByName("PersistentCookie"), Value)
        End Set
    End Property

    Public Sub Submit()
        ' Submits whichever form holds the Email input.
        wp.SubmitForm(wp("Email").form.name, Settings.Timeout)
        wp.WaitForPageLoaded(Settings.Timeout)
        wp.WaitForDocumentReady()
    End Sub


End Class
End Namespace
