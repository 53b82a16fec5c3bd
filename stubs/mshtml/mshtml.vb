' Stand-in for IE's DOM interop assembly (Microsoft.mshtml), which needs COM and Internet
' Explorer and is served by no registry. It declares only the types and members that GCalAPI
' calls early-bound, so that the project builds; nothing here has behaviour, and under Mono no
' page ever reaches these types (WebBrowser.Document.DomDocument throws NotSupportedException).

Public Interface HTMLDocument
    ReadOnly Property body() As IHTMLElement
    ReadOnly Property readyState() As String
    ReadOnly Property forms() As IHTMLElementCollection
    Function getElementById(ByVal id As String) As IHTMLElement
    Function getElementsByName(ByVal name As String) As IHTMLElementCollection
    Function getElementsByTagName(ByVal tagName As String) As IHTMLElementCollection
End Interface

Public Interface IHTMLElementCollection
    Inherits IEnumerable
    ReadOnly Property length() As Integer
    Function item(Optional ByVal name As Object = Nothing, Optional ByVal index As Object = Nothing) As Object
End Interface

Public Interface IHTMLElement
    ReadOnly Property id() As String
    ReadOnly Property innerText() As String
    ReadOnly Property parentElement() As IHTMLElement
    ReadOnly Property style() As IHTMLStyle
    Function getAttribute(ByVal attributeName As String, ByVal flags As Integer) As Object
    Sub click()
End Interface

Public Interface IHTMLStyle
    ReadOnly Property backgroundColor() As Object
    ReadOnly Property visibility() As String
End Interface

Public Interface IHTMLFormElement
    ReadOnly Property name() As String
    Sub submit()
End Interface

Public Interface HTMLInputElement
    Property value() As String
    ReadOnly Property checked() As Boolean
    Sub click()
    Function FireEvent(ByVal eventName As String) As Boolean
End Interface

Public Interface HTMLTextAreaElement
    Property value() As String
    ReadOnly Property form() As IHTMLFormElement
End Interface

Public Interface HTMLSelectElement
    ReadOnly Property value() As String
    ReadOnly Property options() As Object
    Property selectedIndex() As Integer
    Function FireEvent(ByVal eventName As String) As Boolean
End Interface

Public Interface HTMLOptionElement
    ReadOnly Property value() As String
    ReadOnly Property innerText() As String
End Interface

Public Interface HTMLLabelElement
    ReadOnly Property className() As String
    ReadOnly Property innerText() As String
    ReadOnly Property attributes() As Object
End Interface

Public Interface HTMLAnchorElement
    ReadOnly Property attributes() As Object
End Interface

Public Interface HTMLDivElement
End Interface

Public Interface IHTMLDivElement
End Interface
