Imports System.Collections.Specialized
Namespace AutoPilot
  ''' <summary>
  ''' Drives the calendar page through wp. Every step either calls page script or reads the DOM,
  ''' then polls until the page shows the result.
  ''' </summary>
  Public Class GFormMain
    Inherits GFormBase
        ' So we can pass these values into WaitForCalColor.
        Private _tmp_cal As String = ""
        ''' <summary>
        ''' Cleared back to "" and 0 only after WaitForTrue returns. They hold the pending target
        ''' only while the colour wait polls.
        ''' </summary>
        Private _tmp_newIndex As Integer = 0


        ''' <summary>
        ''' Returns the calendar IDs and names
        ''' </summary>
        Public Function ExtractCalendarIDs() As NameValueCollection
            ' Key is the trimmed label text and value is the 'for' attribute without its prefix,
            ' so for="checkbox-abc" gives "abc". NameValueCollection would merge duplicate names
            ' under one key, so a repeated name gets its id appended to keep each calendar apart.
            Dim lNamesAndIDs As New NameValueCollection

            Dim lLabel As mshtml.HTMLLabelElement
            Dim lName As String
            Dim lID As String


            For Each lLabel In wp.Doc.getElementsByTagName("LABEL")
                ' Compares the whole className, so a label that carries other classes as well is
                ' skipped.
                If lLabel.className = "calMenuLabel" Then
                    lName = Trim(lLabel.innerText)
                    lID = lLabel.attributes("for").value
                    lID = lID.Replace("checkbox-", "")
                    If Not lNamesAndIDs(lName) Is Nothing Then lName &= " (" & lID & ")"
                    lNamesAndIDs.Add(lName, lID)
                End If
            Next
            Return lNamesAndIDs
        End Function

        ''' <summary>
        ''' Builds the same "checkbox-" prefix that ExtractCalendarIDs strips. Returns Nothing when
        ''' no label matches.
        ''' </summary>
        Private Function GetLabelForCalendar(ByVal calId As String) As _
          mshtml.HTMLLabelElement
            Return wp.FindElementByTagAndAttribute("LABEL", "for", "checkbox-" & calId)
        End Function

        ''' <summary>
        ''' Loads the name of the calendar, and other details about it.
        ''' </summary>
        Public Sub ShowCalendarDetail(ByVal domId As String)
            ' Opens the details, hides the popup, then blocks until either cnInput or
            ' overrideNameInput exists, whichever appears first.
            wp.InvokeScript("_ShowDetails", domId)
            wp.InvokeScript("_gCalPopup().hide()")
            wp.WaitForElementExists("cnInput", "overrideNameInput")
        End Sub

        Public Sub ShowCalendarDetailByName(ByVal calendarName As String)
            ShowCalendarDetail(ExtractCalendarIDs()(calendarName))
        End Sub
        ''' <summary>
        ''' Gives the DOM time to be completely created.  This isn't
        ''' flawless though!
        ''' </summary>
        Public Sub WaitForLoaded()
            ' Because the calender options is created after the calendar
            ' options are filled in.  Check ShowCalendarDetails for details.
            wp.WaitAWhile(2000)
        End Sub

        Public Sub ShowCreateNewCalendarForm()
            wp.InvokeScript("_newCalendar")
        End Sub
        
    ''' <summary>
    ''' Get reads the inline background colour of the label's parent. Set asks the page script to
    ''' change it, then polls Get until it reports the new index.
    ''' </summary>
    Default Public Property CalendarColor(ByVal calId As String) As GCalendarColor
      Get

        Dim lLabel As mshtml.IHTMLElement

        Dim lBGColor As String

        lLabel = wp.FindElementByTagAndAttribute("LABEL", "for", _
          "checkbox-" & calId)
        ' If no label has for="checkbox-" & calId, lLabel is Nothing and this line throws.
        lBGColor = CStr(lLabel.parentElement.style.backgroundColor)
        ' Returns hex values, for some reason.

        ' The label for the calendar is blank, and you can't turn it 
        ' invisible without hiding the choose text stuff (or the icons).
        ' In some cases, so it's not really fixable.  From API calls, the 
        ' RGB values are all-capped.  Here they're convered to lowercase
        ' hex values, make sure you cast when validating
        Select Case LCase(lBGColor)
          Case "#d96666"
            'Lavender
            Return New GCalendarColor(1)
          Case "#e67399"
            'Sage
            Return New GCalendarColor(2)
          Case "#b373b3"
            'Grape
            Return New GCalendarColor(3)
          Case "#8c66d9"
            'Flamingo 
            Return New GCalendarColor(4)
          Case "#668cb3"
            'Banana
            Return New GCalendarColor(5)
          Case "#668cd9"
            'Tanenerine
            Return New GCalendarColor(6)
          Case "#59bfb3"
            'Peacock
            Return New GCalendarColor(7)
          Case "#65ad89"
            'Sky blue
            Return New GCalendarColor(8)
          Case "#4cb052"
            'No good name 
            Return New GCalendarColor(9)
          Case "#8cbf40"
            'Basil
            Return New GCalendarColor(10)
          Case "#bfbf4d"
            'Mint
            Return New GCalendarColor(11)
          Case "#e0c240"
            'Dull yellowish
            Return New GCalendarColor(12)
          Case "#f2a640"
            'Dull yellowioshred
            Return New GCalendarColor(13)
          Case "#e6804d"
            'Dull redish
            Return New GCalendarColor(14)
          Case "#be9494"
            'Blushies
            Return New GCalendarColor(15)
          Case "#a992a9"
            'Greyish Ballerina
            Return New GCalendarColor(16)
          Case "#8997a5"
            'Cornflower
            Return New GCalendarColor(17)
          Case "#94a2be"
            'Slate
            Return New GCalendarColor(18)
          Case "#85aaa5"
            'Cobalt
            Return New GCalendarColor(19)
          Case "#a7a77d"
            'Light green
            Return New GCalendarColor(20)
          Case "#c4a883"
            'Yellow pale
            Return New GCalendarColor(21)
          ' Any colour not listed throws, including an empty string when the parent has no inline
          ' background. Because waitForCalColor reads through Get, such a colour ends the wait
          ' with this exception instead of a retry.
          Case Else
            Throw New Exception("Came across unrecognized calendar color" & _
              ", behind calendar name label.")
        End Select
      End Get
      Set(ByVal value As GCalendarColor)
        ' A javascript: URL skips the page-load wait in Navigate, so only the document-ready wait
        ' runs here.
        wp.Navigate("javascript:_AlterCalendarColor('" & calId & _
          "', " & value.ColorIndex & ");", 0)
        ' It eventually works in Navigate.  Just needs time to 
        ' change the colors.
        ' For an event driven activity (like unloading or a button with
        ' script code) is evented, if you require a function returning some
        ' value the event never fires.  As a result there is no way to
        ' return a value from a javascript function with actions attached
        ' to it client side.

        _tmp_cal = calId
        _tmp_newIndex = value.ColorIndex
        ' Ends once Get returns value.ColorIndex. It is bounded by the wait's timeout, not by the
        ' script finishing.
        wp.WaitForTrue(AddressOf waitForCalColor)
        _tmp_cal = ""
        _tmp_newIndex = 0
      End Set
    End Property
        ''' <summary>
        ''' Callback for WaitForTrue, which takes no arguments, so the target comes from the _tmp
        ''' fields.
        ''' </summary>
        Private Function waitForCalColor() As Boolean
            Dim lCalColor As GCalendarColor
            lCalColor = CalendarColor(_tmp_cal)
            Return (lCalColor.ColorIndex = _tmp_newIndex)
        End Function

    End Class
End Namespace
