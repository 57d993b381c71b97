Public Delegate Sub MessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)

''' <summary>
''' Carries one line sent to or received from the server, set at construction.
''' </summary>
Public NotInheritable Class MessageEventArgs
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
