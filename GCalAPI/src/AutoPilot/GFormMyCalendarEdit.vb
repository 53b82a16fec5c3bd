' Reads an owned calendar's private feed links and saves edits. Both feeds come from anchors
' inside the DT_private_urls div: the first anchor's href is returned as the XML feed and the
' second as the iCal feed.
Namespace AutoPilot
Public Class GFormMyCalendarEdit
    Inherits GFormMyCalendarBase

    Private Function DIVContainingPrivateFeeds() As mshtml.IHTMLDivElement
        Return wp.GetDiv("DT_private_urls")
    End Function

    Public Function PrivateXMLFeed() As String
        Dim div As mshtml.IHTMLDivElement = DIVContainingPrivateFeeds()
        Dim anchor As mshtml.HTMLAnchorElement = CObj(div).getElementsByTagName("A").item(0)
        Return anchor.attributes("href").value
    End Function

    Public Function PrivateICalFeed() As String
        Dim div As mshtml.IHTMLDivElement = DIVContainingPrivateFeeds()
        Dim anchor As mshtml.HTMLAnchorElement = CObj(div).getElementsByTagName("A").item(1)
        Return anchor.attributes("href").value
    End Function

    Public Sub Save()
        wp.PressButton("Save", False)
    End Sub


End Class
End Namespace
