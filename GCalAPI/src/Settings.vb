''' <summary>
''' Holds process-wide settings and the timing helpers that use them. Settings keeps a timeout value
''' that starts at 20000, an optional event-pumping callback and a browser control, all in shared
''' fields seen by every caller. Timeout turns a millisecond count into a deadline, where a negative
''' count means no deadline, and Check throws once that deadline has passed. Utils.DoEvents passes a
''' remaining-time value to the configured callback, or falls back to processing pending window
''' messages when no callback is set.
''' </summary>
Public Class Settings
    Private Shared _timeout As Integer = 20000

    Public Shared Property Timeout() As Integer
        Get
            Return _timeout
        End Get
        Set(ByVal value As Integer)
            _timeout = value
        End Set
    End Property

    Private Shared _doEventsCallback As DoEventsCallbackDelegate

    Public Shared Property DoEventsCallback() As DoEventsCallbackDelegate
        Get
            Return _doEventsCallback
        End Get
        Set(ByVal value As DoEventsCallbackDelegate)
            _doEventsCallback = value
        End Set
    End Property

    Private Shared _webBrowser As System.Windows.Forms.WebBrowser
    Public Shared Property WebBrowser() As System.Windows.Forms.WebBrowser
        Get
            ' The control is created on the first read if none was assigned; assigning Nothing
            ' makes the next read build a fresh one.
            If _webBrowser Is Nothing Then _
                _webBrowser = New Windows.Forms.WebBrowser
            Return _webBrowser
        End Get
        Set(ByVal value As System.Windows.Forms.WebBrowser)
            _webBrowser = value
        End Set
    End Property

    ''' <summary>
    ''' Receives the value given to Utils.DoEvents, converted to Integer.
    ''' </summary>
    Public Delegate Sub DoEventsCallbackDelegate(ByVal millisecondsLeftToTimeout As Integer)
End Class

Public Class Timeout
    Private _deadline As Date
    Private _timeout_ms As Integer
    Public Operation As String
    ''' <summary>
    ''' Has a negative count, so its deadline is never set and TimedOut stays False.
    ''' </summary>
    Private Shared _never As New Timeout("", -1)
    Public Shared ReadOnly Property Never() As Timeout
        Get
            Return _never
        End Get
    End Property

    Public Sub New(ByVal operation As String, ByVal milliseconds As Integer)
        Me.Operation = operation
        _timeout_ms = milliseconds
        ' A negative count leaves _deadline at its default; TimedOut and MillisecondsLeft rely on
        ' the sign test to ignore it.
        If Not milliseconds < 0 Then
            _deadline = Now.AddMilliseconds(milliseconds)
        End If
    End Sub

    Public Sub Check()
        If Me.TimedOut Then Throw New TimeoutException( _
            Me.Operation & " timed out after " & _
            (_timeout_ms / 1000) & " second(s).")
    End Sub

    Public ReadOnly Property TimedOut() As Boolean
        Get
            ' The sign test is what excludes the unset deadline of an infinite timeout.
            Return _timeout_ms >= 0 And Now > _deadline
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds until the deadline, 0 once it has passed, and -1 for a timeout that never ends.
    ''' </summary>
    Public ReadOnly Property MillisecondsLeft() As Integer
        Get
            If IsInfinite Then Return -1
            ' With 250 ms left this returns 250; after the deadline the difference is negative and
            ' clamps to 0.
            Return Math.Max(0, CInt((_deadline - Now).TotalMilliseconds))
        End Get
    End Property

    Public ReadOnly Property IsInfinite() As Boolean
        Get
            Return _timeout_ms < 0
        End Get
    End Property
End Class

Module Utils
    ''' <summary>
    ''' The parameter has no type, so it is Object, and CInt converts it only when the callback is
    ''' used.
    ''' </summary>
    Friend Sub DoEvents(ByVal millisecondsLeftToTimeout)
        If Settings.DoEventsCallback Is Nothing Then
            Application.DoEvents()
        Else
            Settings.DoEventsCallback.Invoke(CInt(millisecondsLeftToTimeout))
        End If
    End Sub
End Module
