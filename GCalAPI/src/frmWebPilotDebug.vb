''' <summary>
''' Declares a public class with no members in its body.
''' </summary>
Public Class frmWebPilotDebug

End Class
