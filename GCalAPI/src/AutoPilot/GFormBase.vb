Namespace AutoPilot
Public MustInherit Class GFormBase

    ''' <summary>
    ''' Each instance creates its own WebPilot, and all of them are built on Settings.WebBrowser.
    ''' </summary>
    Public wp As New WebPilot(Settings.WebBrowser)

    Protected Function StartTimeout(Optional ByVal operation As String = "Google Calendar interface operation", Optional ByVal milliseconds As Integer = 0) As Object
        ' Zero means use Settings.Timeout, so a zero-millisecond timeout cannot be requested.
        If milliseconds = 0 Then milliseconds = Settings.Timeout
        Return New Timeout(operation, milliseconds)
    End Function


    '<summary>
    'Returns true if WebBrowser is currently showing Logon form.
    'Returns false if logged on.
    '</summary>
    Public Function ShowingLogonForm() As Boolean

        Return GFormLogon.IsShowingLogonForm(wp)

    End Function

    Private Function getLogoutAnchor() As mshtml.HTMLAnchorElement
        For Each element As Object In wp.Doc.getElementsByTagname("A")
            If TypeOf element Is mshtml.HTMLAnchorElement Then
                ' Only the href is lowercased, so the logout URL constant must stay lowercase to
                ' match.
                If element.href.ToLower = "http://www.google.com/calendar/logout" Then
                    Return element
                End If
            End If
        Next element
        Return Nothing
    End Function

    '<summary>
    'Returns true if WebBrowser is showing Google Calendar and there's evidence of a logged-on status.
    '</summary>
    Public Function SignedIn() As Boolean

        ' Both checks must pass: the URL must be on the calendar site and a logout link must be
        ' present.
        If Not wp.WebBrowser.Url.ToString.Contains("http://www.google.com/calendar") Then Return False
        If getLogoutAnchor() Is Nothing Then Return False
        Return True

    End Function

    '<summary>
    'Attempts to obtain SecID value.
    'Will return "" if no SecID can be found in the current Google Calendar page.
    '</summary>
    Public Function SecID() As String
        ' Any error while reading the page is swallowed, and the result is an empty string.
        Try
            If wp.Doc.body.innerText.Contains("SecID") Then
                ' Skips "SecID" plus one separator character, then takes 32 characters. For
                ' "xSecID:ABC…", InStr gives 2, so Mid starts at 2+5+1=8, which is 'A'.
                Return Mid(wp.Doc.body.innerText, InStr(wp.Doc.body.innerText, "SecID") + Len("SecID") + 1, 32)
            End If
        Catch ex As Exception
            ' keep going.
        End Try
        Return ""
    End Function


    Public Sub SignOut()
        wp.Navigate("http://www.google.com/calendar/logout", Settings.Timeout)
    End Sub

End Class
End Namespace
