''' <summary>
'''   Exit writes the settings, the window state and the ini file and empties the temp folder; the close box
'''   asks first while a line is up, and No keeps everything as it was.
''' </summary>
Public Class ExitTests

    Private Shared Function TempFile() As String
        Dim path As String = Application.StartupPath & "/DummyFiles/left.tmp"
        File.WriteAllText(path, "x")
        Return path
    End Function

    <Fact>
    Public Sub ExitWritesTheIniAndEmptiesTheTempFolder()
        TestHost.SaveHost(TestHost.MakeFolder("exit"))
        Using form As MainForm = TestHost.Open()
            Dim temp As String = TempFile()
            TestHost.Find(Of SplitContainer)(form, "splitContainerMain").SplitterDistance = 300
            TestHost.Click(form, "menuHostExit")
            Assert.True(form.IsDisposed)
            Assert.Equal("300", New IniFile().ReadValue("FormMain", "ListWindow", String.Empty))
            Assert.False(File.Exists(temp))
        End Using
    End Sub

    <Fact>
    Public Sub CloseBoxAnsweredNoWhileDialledKeepsTheWindowTheLineAndTheTempFiles()
        Dim dialer As New RasDialer()
        Try
            Using form As MainForm = DialupTests.OpenDialled(dialer)
                Dim temp As String = TempFile()
                Dim shown As List(Of String) = TestHost.Answer(Sub() form.Close(), TestHost.Press(DialogResult.No))
                Assert.Equal(New String() {"プロセスを終了します。よろしくお願いします。"}, shown)
                Assert.False(form.IsDisposed)
                dialer.RefreshStatus()
                Assert.True(dialer.GetIsConnected())
                Assert.True(File.Exists(temp))
                TestHost.Answer(Sub() form.Close(), TestHost.Press(DialogResult.Yes))
            End Using
        Finally
            DialupTests.HangUp(dialer)
        End Try
    End Sub

End Class
