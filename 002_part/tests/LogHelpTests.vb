''' <summary>
'''   Jobs 7-8: the log is saved to the file chosen (an empty log is refused) and cleared; Readme.html is opened from the
'''   program folder or reported missing; About shows the program's title, description and link.
''' </summary>
Public Class LogHelpTests

    ''' <summary>
    ''' Each test writes a fresh host folder to Settings.xml before the form opens, so the window
    ''' always starts on a known host. The log text is put straight into textLog, so the save and
    ''' clear menus act on exactly that text.
    ''' </summary>
    Private Function OpenWithLog(ByVal text As String) As MainForm
        TestHost.SaveHost(TestHost.MakeFolder("log"))
        Dim form As MainForm = TestHost.Open()
        TestHost.Find(Of TextBox)(form, "textLog").Text = text
        Return form
    End Function

    ''' <summary>Types the file into the save dialog and presses Save: under Mono its window holds the FileDialog.</summary>
    Private Function Choose(ByVal file As String) As Func(Of Form, DialogResult)
        ' Returning DialogResult.None keeps Answer from closing the save window itself. Instead,
        ' the window closes through its own Save button, so the form receives the chosen file just
        ' as when a user types it.
        Return Function(f As Form)
                   Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                   Dim dialog As Object = f.GetType().GetField("owner", flags).GetValue(f)
                   TestHost.Later(Sub()
                                             ' The name goes into the dialog's file-name box
                                             ' before Save is pressed, so the save path reads it
                                             ' as typed input.
                                             CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = file
                                             CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                                         End Sub)
                   Return DialogResult.None
               End Function
    End Function

    <Fact>
    Public Sub SavesTheLogToTheFileChosen()
        ' The target lies in a new, empty folder, so reading it afterwards shows that the save
        ' created it.
        Dim file As String = Path.Combine(TestHost.MakeFolder("saved"), "log.txt")
        Using form As MainForm = OpenWithLog("220 ready" & vbCrLf & "530 denied" & vbCrLf)
            TestHost.Answer(Sub() TestHost.Click(form, "menuToolLogSave"), Choose(file))
            ' The saved text must match the log exactly, including both CR LF endings, so nothing
            ' is trimmed or added on save.
            Assert.Equal("220 ready" & vbCrLf & "530 denied" & vbCrLf, IO.File.ReadAllText(file))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AClearedLogIsNotSaved()
        Using form As MainForm = OpenWithLog("220 ready")
            ' After Clear, the save below runs against an empty log.
            TestHost.Click(form, "menuToolLogClear")
            Assert.Equal(String.Empty, TestHost.Find(Of TextBox)(form, "textLog").Text)
            ' Only one answer is supplied, for the message box that refuses the empty log. If a
            ' save dialog opened instead, its title would be recorded and the assertion below
            ' would fail.
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuToolLogSave"), TestHost.Press(DialogResult.OK))
            ' Exactly one window is expected, and its text is read from the message box's
            ' msgbox_text field.
            Assert.Equal(New String() {"保存するログがありません"}, shown.ToArray())
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OpensTheReadmeBesideTheProgramOrSaysItIsMissing()
        ' The readme is looked for in Application.StartupPath, which is the folder the test
        ' program runs from.
        Dim readme As String = Path.Combine(Application.StartupPath, "Readme.html")
        Using form As MainForm = OpenWithLog(String.Empty)
            ' With the file present, no modal window may appear, so the list of shown texts must
            ' be empty.
            Assert.Empty(TestHost.Answer(Sub() TestHost.Click(form, "menuHelpReadme"), TestHost.Press(DialogResult.OK)))

            ' Moving the file aside makes it missing. Finally moves it back even when the
            ' assertion fails, so later tests still find it.
            File.Move(readme, readme & ".away")
            Try
                Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuHelpReadme"), TestHost.Press(DialogResult.OK))
                Assert.Equal(New String() {"Readme.html が見つかりません"}, shown.ToArray())
            Finally
                File.Move(readme & ".away", readme)
            End Try
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheTitleDescriptionAndLinkFromAppInfo()
        Using form As MainForm = OpenWithLog(String.Empty)
            Dim texts As New List(Of String)
            ' The About window is answered by recording the text of its title, mode, description
            ' and link controls and then pressing OK.
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuHelpAbout"),
                                                           Function(f As Form)
                                                               For Each name As String In New String() {"labelTitle", "labelMode", "labelDescription", "linkWebsite"}
                                                                   texts.Add(TestHost.Find(Of Control)(f, name).Text)
                                                               Next
                                                               Return DialogResult.OK
                                                           End Function)
            ' About is not a message box, so shown(0) is the window's caption, which must equal
            ' the title as well.
            Assert.Equal(AppInfo.Title, shown(0))
            Assert.Equal(AppInfo.Title, texts(0))
            Assert.Equal("FTPS: Explicit", texts(1))
            Assert.Contains(AppInfo.Version, texts(2))
            Assert.EndsWith(AppInfo.Copyright, texts(2))
            Assert.Equal("http://ftpclient.example/", texts(3))
            form.Close()
        End Using
    End Sub

End Class
