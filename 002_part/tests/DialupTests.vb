''' <summary>
'''   A host with dial-up set dials its entry before connecting, on the dial-up stand-in's default phonebook
'''   (APPDATA points it at the test's folder); exit hangs up after its confirmation.
''' </summary>
Public Class DialupTests

    ''' <summary>Points the stand-in's default phonebook at a new folder, which the next saved host starts in.</summary>
    Friend Shared Sub NewPhonebook()
        Environment.SetEnvironmentVariable("APPDATA", TestHost.MakeFolder("dialup"))
    End Sub

    ''' <summary>Saves one host with dial-up set on entryName.</summary>
    Friend Shared Sub SaveDialupHost(ByVal entryName As String)
        TestHost.SaveHost(Environment.GetEnvironmentVariable("APPDATA"))
        Dim settings As DsaFtp.AppSettings = CType(SettingsHolder.XmlStore.Load(), DsaFtp.AppSettings)
        settings.Hosts(0).ConnectDialup = True
        settings.Hosts(0).EntryName = entryName
        SettingsHolder.XmlStore.Save(settings)
    End Sub

    ''' <summary>Makes an entry with the stand-in's new-entry dialog, saves a host that dials it, and connects.</summary>
    Friend Shared Function OpenDialled(ByVal dialer As RasDialer) As MainForm
        NewPhonebook()
        Assert.True(dialer.ShowNewEntryDialog(IntPtr.Zero))
        SaveDialupHost(dialer.GetAllEntryNames()(0))
        Dim form As MainForm = TestHost.Open()
        ' The host has no address, so the FTP connection after the dial fails at once.
        Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuHostConnect"), TestHost.Press(DialogResult.OK))
        Assert.Equal(New String() {"サーバに接続できませんでした。"}, shown)
        Return form
    End Function

    Friend Shared Sub HangUp(ByVal dialer As RasDialer)
        dialer.RefreshStatus()
        If dialer.GetIsConnected() Then dialer.Disconnect()
    End Sub

    <Fact>
    Public Sub ConnectDialsTheEntryAndExitHangsUpAfterConfirming()
        Dim dialer As New RasDialer()
        Try
            Using form As MainForm = OpenDialled(dialer)
                dialer.RefreshStatus()
                Assert.True(dialer.GetIsConnected())

                Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuHostExit"), TestHost.Press(DialogResult.Yes))
                Assert.Equal(New String() {"プロセスを終了します。よろしくお願いします。"}, shown)
                dialer.RefreshStatus()
                Assert.False(dialer.GetIsConnected())
                Assert.True(form.IsDisposed)
            End Using
        Finally
            HangUp(dialer)
        End Try
    End Sub

    <Theory>
    <InlineData("", "ダイアルアップ エントリ名が設定されていません。")>
    <InlineData("Nowhere", "接続出来ませんでした。")>
    Public Sub ConnectWithoutAnEntryIsRefused(ByVal entryName As String, ByVal message As String)
        NewPhonebook()
        SaveDialupHost(entryName)
        Using form As MainForm = TestHost.Open()
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuHostConnect"), TestHost.Press(DialogResult.OK))
            Assert.Equal(New String() {message}, shown)
            Assert.False(New RasDialer().GetIsConnected())
            form.Close()
        End Using
    End Sub

End Class
