''' <summary>
''' Reports one line sent to or received from the server.
''' </summary>
Public Delegate Sub MessageEventHandler(ByVal sender As Object, ByVal e As LogEventArgs)
