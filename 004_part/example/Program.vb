''' <summary>
''' Connects the library's FtpClient to the FTP server given on the command line (host, port) and
''' prints every line it sends and receives and the outcome.
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: FtpClientExample.exe HOST PORT")
            Return 2
        End If
        Dim client As New FtpClient()
        client.Host = args(0)
        client.Port = Integer.Parse(args(1))
        AddHandler client.CommandSent, Sub(sender As Object, e As LogEventArgs) Console.WriteLine("sent:     " & e.Message.TrimEnd())
        AddHandler client.ResponseReceived, Sub(sender As Object, e As LogEventArgs) Console.WriteLine("received: " & e.Message.TrimEnd())
        AddHandler client.StateChanged, Sub(sender As Object, e As EventArgs) Console.WriteLine("state:    " & client.State.ToString())
        Console.WriteLine("connecting to " & client.Host & ":" & client.Port & " (timeout " & client.Timeout & " ms)")
        If client.Connect() Then
            Console.WriteLine("connected")
            client.Disconnect()
            Return 0
        End If
        Console.WriteLine("the connection attempt failed; connected = " & client.Connected)
        Return 1
    End Function

End Module
