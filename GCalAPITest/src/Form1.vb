' Drives Google Calendar web pages through the GCalAPI.AutoPilot form wrappers when the form
' loads. It opens the logon page, asks for credentials only if no session is signed in, then waits
' for the main page and reads every calendar ID from it. For each calendar it opens the detail
' page, reads the edit form's fields, cancels that form, then reads the color from the main form,
' appending each value to TextBox1.
Imports GCalAPI

Public Class Form1
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Settings.Timeout = 8000

        Dim formLogon As New GCalAPI.AutoPilot.GFormLogon
        Dim formMain As New GCalAPI.AutoPilot.GFormMain
        Dim formEditCal As New GCalAPI.AutoPilot.GFormMyCalendarEdit

        formLogon.wp.ShowDebugForm() 'TESTING

        formLogon.OpenLogonPage()
        If Not formLogon.SignedIn Then
            formLogon.UserEmail = InputBox("Enter your Google Calendar username (email address)." & vbCrLf & vbCrLf & _
                "To avoid this step in the future, log in using Internet Explorer and leave the " & _
                "Remember Me box checked.", "Logon Required")
            formLogon.Password = InputBox("Enter your Google Calendar password.", "Logon Required")
            formLogon.Submit()
        End If

        formMain.WaitForLoaded()
        ' Keys are the names shown in the output, and values are the IDs passed to
        ' ShowCalendarDetail; an empty collection skips the loop, since 0 To -1 never runs.
        Dim calIDList As Specialized.NameValueCollection = formMain.ExtractCalendarIDs()
        For i = 0 To calIDList.Count - 1
            TextBox1.Text &= "Calendar: " & calIDList.Keys(i) & vbCrLf
            formMain.ShowCalendarDetail(calIDList.Item(i))
            formMain.wp.DebugRefresh()
            ' Subscribed calendars print only their name, skipping the details and color.
            Dim subscribedOnly As Boolean = formEditCal.IsSubscribedCalendar()
            If Not subscribedOnly Then
                TextBox1.Text &= "Description: " & formEditCal.Description & vbCrLf
                TextBox1.Text &= "Location: " & formEditCal.Location & vbCrLf
                TextBox1.Text &= "Timezone: " & formEditCal.Timezone.Zone & vbCrLf
                TextBox1.Text &= "Private iCal feed: " & formEditCal.PrivateICalFeed() & vbCrLf
                TextBox1.Text &= "Private XML feed: " & formEditCal.PrivateXMLFeed() & vbCrLf
            End If
            ' Called for every calendar, subscribed or not, before the color is read and the next
            ' calendar is opened.
            formEditCal.Cancel()
            If Not subscribedOnly Then
                ' calIDList(i) indexes by position, giving the same ID as Item(i) above.
                Dim calColor As GCalendarColor = formMain.CalendarColor(calIDList(i))
                TextBox1.Text &= "Color: " & calColor.ColorIndex & " (" & calColor.asRGB & ")" & vbCrLf
            End If
            TextBox1.Text &= vbCrLf
        Next
    End Sub
End Class
