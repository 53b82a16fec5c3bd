''' <summary>
''' A calendar's time zone, named as the service's 'preftz' list box names it in its option values.
''' </summary>
Public Class GTimeZone

    Private _zone As String

    Sub New(ByVal zone As String)
        _zone = zone
    End Sub

    Public ReadOnly Property Zone() As String
        Get
            Return _zone
        End Get
    End Property
End Class
