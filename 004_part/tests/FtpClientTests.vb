Imports System.Collections.Generic
Imports Xunit

Public Class FtpClientTests

    ' The keep-alive thread acts only while State is Idle, so every public call must be Busy while it
    ' runs and Idle again when it returns, also when it fails.
    <Fact>
    Public Sub PublicCallIsBusyWhileItRunsAndIdleAfter()
        Dim client As New FtpClient()
        Dim seen As New List(Of FtpState)
        AddHandler client.StateChanged, Sub(sender As Object, e As EventArgs) seen.Add(client.State)
        client.GetCurrentDirectory()
        Assert.Equal(New FtpState() {FtpState.Busy, FtpState.Idle}, seen.ToArray())
    End Sub

End Class
