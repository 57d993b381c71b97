''' <summary>
'''   What the FTP client reports during a transfer shows in the main window.
''' </summary>
Public Class RemoteTests

    <Fact>
    Public Sub ShowsTheProgressOfATransferOver2GB()
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        TestHost.SaveHost(TestHost.MakeFolder("remote"))
        Using form As MainForm = TestHost.Open()
            ' The client and its progress handler are private, so reflection reaches them and the
            ' handler is called directly, as if the client had reported progress.
            Dim client As FtpClient = CType(GetType(MainForm).GetField("ftpCom", flags).GetValue(form), FtpClient)
            Dim progress As ProgressHandler = CType(GetType(FtpClient).GetField("m_progress", flags).GetValue(client), ProgressHandler)
            ' A 6 GB transfer is past Integer.MaxValue, yet the bar's Integer Value and Maximum
            ' must still show half of size as exactly half the bar.
            Dim size As Long = 6L * 1024 * 1024 * 1024
            progress(client, New FileTransferEventArgs("disk.img", "/tmp", "/pub", "disk.img", 0, 1, size, size, size \ 2, size \ 2, FtpSession.Binary, ProgressPhase.Download))
            Dim bar As ToolStripProgressBar = CType(GetType(MainForm).GetField("toolStripProgress1", flags).GetValue(form), ToolStripProgressBar)
            Assert.Equal(bar.Maximum \ 2, bar.Value)
            form.Close()
        End Using
    End Sub

End Class
