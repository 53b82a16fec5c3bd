Imports System.Web

Namespace AutoPilot
  ''' <summary>
  ''' Wraps a WinForms WebBrowser. Every wait is a loop that pumps Utils.DoEvents (Application.DoEvents
  ''' unless Settings.DoEventsCallback is set) so the browser can progress, so calls must run on
  ''' the thread that owns the control.
  ''' </summary>
  Public Class WebPilot
    Public WebBrowser As WebBrowser
    ''' <summary>
    ''' Bounds every loop that uses startDOMTimeout.
    ''' </summary>
    Public DOMTimeoutMilliseconds As Integer = 5000
    Private Shared _debugForm As frmWebPilotDebug

    Public Sub New()
      WebBrowser = New WebBrowser
      ' Keeps page script errors from opening dialogs, which would stall the wait loops.
      WebBrowser.ScriptErrorsSuppressed = True
    End Sub
    Public Sub New(ByVal WebBrowser As WebBrowser)
      Me.WebBrowser = WebBrowser
      WebBrowser.ScriptErrorsSuppressed = True
    End Sub

    ''' <summary>
    ''' The operation text labels the wait. Loops call Check on each pass.
    ''' </summary>
    Private Function startDOMTimeout(ByVal operation As String) As Timeout
      Return New Timeout(operation, DOMTimeoutMilliseconds)
    End Function

#Region "Utility"
    ''' <summary>
    ''' Takes the text and makes it URL safe (and readable which is more
    ''' important for debugging).
    ''' </summary>
    ''' <param name="text">Text to make URL-safe.</param>
    Public Shared Function URLEscape(ByVal text As String) As String
      ' HttpUtility.UrlEncode turns a space into '+', which suits query strings rather than paths.
      Return HttpUtility.UrlEncode(text)
    End Function
#End Region

#Region "Browser Window"

    Public ReadOnly Property Doc() As mshtml.HTMLDocument
      Get
        ' WebBrowser.Document is Nothing before the first navigation, and this then throws;
        ' DocumentReady checks for that first.
        Return WebBrowser.Document.DomDocument
      End Get
    End Property

    ''' <summary>
    ''' Displays a floating window containing the WebPilot.WebBrowser. 
    ''' Use it for debugging.
    ''' </summary>
    ''' <example>This shows the floating window 1005 pixels left of the primary 
    ''' screen, and 115 pixels from the top.
    ''' <code>wp.ShowDebugForm(-1005, 115)</code>
    ''' </example>
    Public Sub ShowDebugForm(Optional ByVal x As Integer = -1005, _
      Optional ByVal y As Integer = 115)
      ' The debug form is Shared, so one window serves all instances. The old one is closed only
      ' if it is still visible, and its browser is taken out first, as closing disposes its controls.
      If Not _debugForm Is Nothing AndAlso _debugForm.Visible Then
        _debugForm.Controls.Clear()
        _debugForm.Close()
      End If
      _debugForm = New frmWebPilotDebug
      ' A control has one parent, so this moves the browser out of any container it was in.
      _debugForm.Controls.Add(WebBrowser)
      WebBrowser.Dock = DockStyle.Fill
      WebBrowser.Location = New Point(0, 0)
      WebBrowser.MinimumSize = New Size(20, 20)
      _debugForm.Show()
      _debugForm.Left = x
      _debugForm.Top = y
      Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Refreshes the browser window, so you can see what's happening in 
    ''' real-time. 
    ''' </summary>
    ''' <remarks>For debugging purposes only.
    ''' Use wp.ShowDebugForm to activate this.</remarks>
    Public Sub DebugRefresh()
      If Not _debugForm Is Nothing Then _debugForm.Refresh()
      Application.DoEvents()
    End Sub
#End Region

#Region "Waits"
    ''' <summary>
    ''' Navigates to the URL, and waits for DOM to be created.
    ''' </summary>
    ''' <param name="url">Address to navigate to.</param>
    Public Sub Navigate(ByVal url As String, _
      ByVal timeoutMilliseconds As Integer)
      WebBrowser.Navigate(url)
      ' The page-load wait is skipped for javascript: URLs and when the timeout is 0. The
      ' document-ready wait always runs.
      If Not url.StartsWith("javascript:") And Not timeoutMilliseconds = 0 Then WaitForPageLoaded(timeoutMilliseconds)
      WaitForDocumentReady()
    End Sub

    Public Sub WaitForPageLoaded(ByVal timeoutMilliseconds As Integer)
      Dim lTimer As New Timeout("Waiting for page to load", timeoutMilliseconds)
      Do Until WebBrowser.ReadyState = WebBrowserReadyState.Complete
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop

    End Sub


    Public Function DocumentReady() As Boolean
      If WebBrowser.Document Is Nothing Then
        Return False
      End If
      If Doc Is Nothing Then
        Return False
      End If
      ' This is the document's own readyState, separate from the control's ReadyState used in
      ' WaitForPageLoaded.
      Return (Doc.readyState = "complete")
    End Function
    ''' <summary>
    ''' Waits for the DOM to be created
    ''' </summary>
    Public Sub WaitForDocumentReady()
      Dim lTimer As Timeout = startDOMTimeout("Waiting for document to become available")
      Do Until DocumentReady()
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
    End Sub

    Public Function ElementExists(ByVal id As String) As Boolean
      Return Not Doc.getElementById(id) Is Nothing
    End Function
    ''' <summary>
    ''' Gets the elment if it exists.  Does not do a wait!
    ''' </summary>
    ''' <param name="id">HTML ID attribute.</param>
    ''' <returns>Returns Nothing if the element can't be found.</returns>
    ''' <remarks>This does not do a wait!</remarks>
    Public Function GetElement(ByVal id As String) As mshtml.IHTMLElement
      Return Doc.getElementById(id)
    End Function

    ''' <summary>
    ''' Returns the first id, in argument order, found on a pass. Throws when no id is given.
    ''' </summary>
    Public Function WaitForElementExists(ByVal ParamArray id() As String) As mshtml.IHTMLElement
      Dim el As mshtml.IHTMLElement
      Dim lTimer As Timeout

      If id.Length = 0 Then Throw New ArgumentException( _
        "Must specify at least one element to wait for.")
      WaitForDocumentReady()

      If id.Length = 1 Then
        lTimer = startDOMTimeout("Waiting for element '" & id(0) & _
          "' to be created")
      Else
        Dim id_list As String
        Dim i As Integer
        For i = 0 To id.Length - 1
          id_list += "'" & id(i) & "', "
        Next
        ' Only spaces are trimmed, so ("a", "b") yields "'a', 'b',".
        id_list = id_list.TrimEnd(New Char() {" "c})
        lTimer = startDOMTimeout("Waiting for one one of these elements to be created: " & id_list)
      End If

      Do
        For i As Integer = 0 To id.Length - 1
          ' When several ids exist, the earlier argument wins.
          el = Doc.getElementById(id(i))
          If Not el Is Nothing Then Exit Do
        Next
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop

      Return el

    End Function


    Public Function WaitForElementExistsByName(ByVal name As String) As mshtml.IHTMLElementCollection
      Dim el As mshtml.IHTMLElementCollection
      Dim lTimer As Timeout

      WaitForDocumentReady()
      lTimer = startDOMTimeout("Waiting for element with name '" & name & "' to be created")
      Do
        el = Doc.getElementsByName(name)
        ' An empty collection counts as not found. The whole collection is returned, not just its
        ' first element.
        If Not el Is Nothing AndAlso el.length > 0 Then Exit Do
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
      Return el
    End Function

    Public Sub WaitForElementVisible(ByVal element As mshtml.IHTMLElement)
      Dim lTimer As Timeout = _
        startDOMTimeout("Waiting for element '" & element.id & _
          " to be shown")
      ' Reads only the inline style. Visibility set by a stylesheet, or left at its default, never
      ' satisfies this, and the loop runs until the timeout.
      Do Until LCase(element.style.visibility) = "visible"
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
    End Sub

    Public Function WaitForElementVisible(ByVal id As String) As mshtml.IHTMLElement
      Dim el As mshtml.IHTMLElement

      el = WaitForElementExists(id)
      WaitForElementVisible(el)
      Return el
    End Function

    ''' <summary>
    ''' Waits for the element to exists and contain the innerText
    ''' </summary>
    ''' <param name="id">HTML ID attribute.</param>
    ''' <param name="innerText">Text you want to see.  Includes blanks, so 
    ''' do a trim before calling this.</param>
    Public Function WaitForInnerText(ByVal id As String, ByVal innerText As String) As mshtml.IHTMLElement
      Dim lEl As mshtml.IHTMLElement
      Dim lTimer As Timeout

      lEl = WaitForElementExists(id)
      lTimer = startDOMTimeout("Waiting for element '" & id & "' to show text '" & innerText & "'")
      ' Exact, case-sensitive match, whitespace included.
      Do Until lEl.innerText = innerText
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
      Return lEl
    End Function

#End Region

#Region "ListBoxes"

    Public Function Listboxes(ByVal id As String) As mshtml.HTMLSelectElement
      Return Doc.getElementById(id)
    End Function

    Public Function SetListBoxByText(ByVal id As String, ByVal text As String) As mshtml.HTMLSelectElement
      Dim lDD As mshtml.HTMLSelectElement
      lDD = Listboxes(id)
      SetListBoxByText(lDD, text)
      Return lDD
    End Function

    ''' <summary>
    ''' Selects the first option whose text matches exactly, and fires no page events. Throws if
    ''' nothing matches.
    ''' </summary>
    Public Sub SetListBoxByText(ByVal element As mshtml.HTMLSelectElement, ByVal text As String)
      Dim i As Integer
      For i = 0 To element.options.length - 1
        If element.options(i).text = text Then
          element.selectedIndex = i
          Exit Sub
        End If
      Next
      Throw New ArgumentOutOfRangeException("text", text, "'" & _
        text & "' was not found in the HTMLSelectElement.options() collection.")

    End Sub

    Public Function SetListboxByTextWithEvents(ByVal id As String, ByVal text As String) As mshtml.HTMLSelectElement
      Dim lDD As mshtml.HTMLSelectElement
      lDD = Listboxes(id)
      SetListboxByTextWithEvents(lDD, text)
      Return lDD
    End Function

    ''' <summary>
    ''' Fires focus, change and blur around the selection, in the order a user's edit would produce.
    ''' </summary>
    Public Sub SetListboxByTextWithEvents(ByVal element As mshtml.HTMLSelectElement, ByVal text As String)
      element.FireEvent("onfocus")
      SetListBoxByText(element, text)
      element.FireEvent("onchange")
      element.FireEvent("onblur")
    End Sub

    Public Function SetListBoxByValue(ByVal id As String, ByVal value As String) As mshtml.HTMLSelectElement
      Dim lDD As mshtml.HTMLSelectElement
      lDD = Listboxes(id)
      SetListBoxByValue(lDD, value)
      Return lDD
    End Function

    Public Sub SetListBoxByValue(ByVal element As mshtml.HTMLSelectElement, ByVal value As String)
      Dim i As Integer
      For i = 0 To element.options.length - 1
        If element.options(i).value = value Then
          element.selectedIndex = i
          Exit Sub
        End If
      Next
      Throw New ArgumentOutOfRangeException("value", value, "'" & value & "' was not found in the HTMLSelectElement.options() collection.")

    End Sub

    Public Function SetListboxByValueWithEvents(ByVal id As String, ByVal value As String) As mshtml.HTMLSelectElement
      Dim lDD As mshtml.HTMLSelectElement
      lDD = Listboxes(id)
      SetListboxByValueWithEvents(lDD, value)
      Return lDD
    End Function

    Public Sub SetListboxByValueWithEvents(ByVal element As mshtml.HTMLSelectElement, ByVal value As String)
      element.FireEvent("onfocus")
      SetListBoxByValue(element, value)
      element.FireEvent("onchange")
      element.FireEvent("onblur")
    End Sub

#End Region

#Region "Textboxes"

    ''' <summary>
    ''' Default property, so wp(id) looks up a text area by id without waiting.
    ''' </summary>
    Default Public ReadOnly Property Textboxes(ByVal id As String) As mshtml.HTMLTextAreaElement
      Get
        Return GetElement(id)
      End Get
    End Property

    ''' <summary>
    ''' Functionally the same as SetInputElementWithEvents()
    ''' </summary>
    Public Function SetTextboxWithEvents(ByVal id As String, _
        ByVal value As String) As mshtml.HTMLTextAreaElement
      Return SetInputElementWithEvents(id, value)
    End Function

#End Region

#Region "Inputs"
    Public Function SetInputElementWithEvents(ByVal id As String, _
        ByVal value As String) As mshtml.HTMLInputElement
      Dim input As mshtml.HTMLInputElement
      input = Doc.getElementById(id)
      ' The value is set between focus and change, so onchange handlers see the new value.
      input.FireEvent("onfocus")
      input.value = value
      input.FireEvent("onchange")
      input.FireEvent("onblur")
      Return input
    End Function

    Public Function InputElements(ByVal id As String) As mshtml.HTMLInputElement
      ' Only works with ID, and not text.
      ' Works with textareas in someways (typing in text, not the text
      ' itself)
      Return Doc.getElementById(id)
    End Function

    Public Function GetInputElementByName(ByVal name As String) As mshtml.HTMLInputElement
      Dim lCollection As mshtml.IHTMLElementCollection
      lCollection = Doc.getElementsByName(name)
      ' Returns Nothing on no match, otherwise the first match in document order.
      If lCollection.length = 0 Then Return Nothing
      ' Multiple things can have the same name in HTML.
      Return lCollection.item(0)
    End Function

    Public Function SetCheckboxWithEvents(ByVal id As String, _
      ByVal value As Boolean)
      Dim checkbox As mshtml.HTMLInputElement
      checkbox = Doc.getElementById(id)
      SetCheckboxWithEvents(checkbox, value)
      Return checkbox
    End Function

    Public Sub SetCheckboxWithEvents(ByVal checkbox As mshtml.HTMLInputElement, _
      ByVal value As Boolean)
      ' Clicks only when the state differs, so the page's click handlers run. A box already in the
      ' wanted state gets no event.
      If checkbox.checked Xor value Then
        checkbox.click()
      End If
    End Sub
#End Region

#Region "Forms"

    Public ReadOnly Property Forms(ByVal name As String) As mshtml.IHTMLFormElement
      Get
        ' forms.item accepts a form's name or id.
        Return Doc.forms.item(name)
      End Get
    End Property

    Public Sub SubmitForm(ByVal name As String, ByVal timeoutMilliseconds As Integer)
      Forms(name).submit()
      WaitForPageLoaded(timeoutMilliseconds)
      WaitForDocumentReady()
    End Sub

#End Region

#Region "Javascript Functions"

    Public Function InvokeScript(ByVal scriptName As String, _
      ByVal ParamArray args() As Object) As Object
      Return WebBrowser.Document.InvokeScript(scriptName, args)
    End Function

#End Region

#Region "Divs"

    Public Function GetDiv(ByVal id As String) As mshtml.HTMLDivElement
      Return GetElement(id)
    End Function

#End Region

#Region "Buttons"

    Public Function WaitForElementWithTagAndValue(ByVal tagName As String, _
      ByVal value As String, Optional ByVal ignoreValueCase As Boolean = True) As mshtml.IHTMLElement
      Dim lElement As mshtml.IHTMLElement
      Dim lTimer As Timeout
      lTimer = startDOMTimeout("Waiting for tag '" & tagName & "' with value  '" & value & "'")
      Do
        lElement = FindElementByTagAndValue(tagName, value, ignoreValueCase)
        If Not lElement Is Nothing Then Exit Do
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
      Return lElement
    End Function

    Public Function FindElementByTagAndValue(ByVal tag As String, _
      ByVal value As String, _
      Optional ByVal ignoreValueCase As Boolean = True) As mshtml.IHTMLElement
      Dim lElement As mshtml.IHTMLElement
      For Each lElement In Doc.getElementsByTagName(tag)
        ' Reads value late-bound, so the tag must have a value property. An ignoreValueCase of
        ' True compares case-insensitively.
        If String.Compare(CObj(lElement).value, value, _
          ignoreValueCase) = 0 Then Return lElement
      Next
      Return Nothing
    End Function

    Public Function FindElementByTagAndAttribute(ByVal tagName As String, _
      ByVal attributeName As String, _
      ByVal attributeValue As String, _
      Optional ByVal ignoreValueCase As Boolean = True) As mshtml.IHTMLElement
      ' This is like getElementById, but looks for all tags with the 
      ' given attributeName, over all elements.
      Dim lElement As mshtml.IHTMLElement
      For Each lElement In Doc.getElementsByTagName(tagName)
        ' When getAttribute yields Nothing or DBNull, the attribute node's nodeValue is compared
        ' instead.
        If Not lElement.getAttribute(attributeName, 0) Is Nothing AndAlso _
          Not lElement.getAttribute(attributeName, 0) Is System.DBNull.Value Then
          If String.Compare(CStr(lElement.getAttribute(attributeName, 0)), attributeValue, _
            ignoreValueCase) = 0 Then Return lElement
        Else
          ' The getAttributeNode goes past all dynamic helpers and works
          ' directly with DOM.
          If Not CObj(lElement).getAttributeNode(attributeName) Is Nothing Then
            If String.Compare(CObj(lElement).getAttributeNode(attributeName).nodeValue, _
               attributeValue, _
              ignoreValueCase) = 0 Then Return lElement
          End If
        End If
      Next
      Return Nothing

    End Function

    Public Function WaitForElementWithTagAndAttribute(ByVal tagName As String, _
      ByVal attributeName As String, _
      ByVal attributeValue As String, _
      Optional ByVal ignoreValueCase As Boolean = True) As mshtml.IHTMLElement
      Dim lElement As mshtml.IHTMLElement
      Dim lTimer As Timeout
      lTimer = startDOMTimeout("Waiting for " & tagName & " tag with " & _
        attributeName & " = '" & attributeValue & "'.")
      Do
        lElement = FindElementByTagAndAttribute(tagName, attributeName, _
          attributeValue, ignoreValueCase)
        If Not lElement Is Nothing Then Exit Do
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
      Return lElement
    End Function

    ''' <summary>
    ''' Caption is compared with the button's value property, not its displayed text.
    ''' </summary>
    Public Sub PressButton(ByVal Caption As String, Optional ByVal ignoreCase As Boolean = False)
      Dim lElement As mshtml.IHTMLElement
      lElement = WaitForElementWithTagAndValue("BUTTON", Caption, _
        ignoreCase)
      lElement.click()
    End Sub

    Public Sub WaitAWhile(ByVal milliseconds As Integer)
      Dim lTime As DateTime = Now.ToUniversalTime
      ' Uses UTC so a clock change for daylight saving does not stretch or cut the wait. With 2000
      ' it pumps messages for two seconds. There is no timeout.
      Do While Now.ToUniversalTime < lTime.AddMilliseconds(milliseconds)
        Utils.DoEvents(Math.Max(0, (lTime.AddMilliseconds(milliseconds) - Now.ToUniversalTime).TotalMilliseconds))
      Loop
    End Sub
    Public Delegate Function BooleanCallback() As Boolean
    Public Sub WaitForTrue(ByVal callback As BooleanCallback)
      ' For use with a custom function.
      'Note, javascript functions cannot return a value back in execution.
      Dim lTimer As Timeout = startDOMTimeout("Waiting for callback to to return true")
      ' The callback runs before the first Check, so one that is already true returns at once.
      ' Exceptions from the callback pass straight out.
      Do Until callback.Invoke()
        lTimer.Check()
        Utils.DoEvents(lTimer.MillisecondsLeft)
      Loop
    End Sub

#End Region


  End Class

End Namespace
