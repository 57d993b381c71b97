''' <summary>
''' Event argument carrying one message string, set once at construction and exposed read-only.
''' </summary>
Public NotInheritable Class LogEventArgs
    Inherits EventArgs

    Private messageText As String

    Public Sub New(ByVal message As String)
        messageText = message
    End Sub

    Public ReadOnly Property Message() As String
        Get
            Return messageText
        End Get
    End Property

End Class
