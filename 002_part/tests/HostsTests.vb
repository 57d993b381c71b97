''' <summary>
'''   Jobs 2 and 3: hosts are added, removed, copied, selected in the toolbar combo and set up, and kept in Settings.xml.
''' </summary>
Public Class HostsTests

    ''' <summary>
    ''' The settings file next to the executable; tests read its raw bytes to show that a refused or
    ''' cancelled action leaves it byte for byte unchanged.
    ''' </summary>
    Private Shared ReadOnly SettingsFile As String = Path.Combine(Application.StartupPath, "Settings.xml")

    <Fact>
    Public Sub AddAppendsAnUnsetHostAndSelectsIt()
        ' TestHost.SaveHost leaves one host, which the assertions below expect to be named "test".
        TestHost.SaveHost(TestHost.MakeFolder("add"))
        Using form As MainForm = TestHost.Open()
            TestHost.Click(form, "menuHostAdd")
            ' The new host is appended after the existing one rather than inserted, and the
            ' selection moves onto it.
            Assert.Equal(New String() {"test", "未設定2"}, HostNames(form))
            Assert.Equal(1, HostCombo(form).SelectedIndex)
            form.Close()
        End Using
        ' This is read after the form has closed, so it passes whether the add is saved at once or
        ' on exit.
        Assert.Equal("未設定2", Saved().Hosts(1).HostName)
    End Sub

    <Fact>
    Public Sub RemoveAsksFirstAndDropsTheSelectedHostOnlyOnYes()
        SaveHosts(TestHost.MakeFolder("rm0"), TestHost.MakeFolder("rm1"))
        Using form As MainForm = TestHost.Open()
            HostCombo(form).SelectedIndex = 0
            Dim remove As Action = Sub() TestHost.Click(form, "menuHostRemove")
            ' The prompt names the host selected just above; answering No must leave both hosts in
            ' the file.
            Assert.Equal("h0 を削除してもよろしいですか？", TestHost.Answer(remove, TestHost.Press(DialogResult.No)).Single())
            Assert.Equal(2, Saved().Hosts.Length)
            ' The same action is run again, this time answered Yes.
            TestHost.Answer(remove, TestHost.Press(DialogResult.Yes))
            Assert.Equal(New String() {"h1"}, HostNames(form))
            form.Close()
        End Using
        ' Single throws unless exactly one host remains, so this also checks the count.
        Assert.Equal("h1", Saved().Hosts.Single().HostName)
    End Sub

    <Fact>
    Public Sub CopyGivesTheTargetTheSourceSettingsUnderItsOwnName()
        SaveHosts(TestHost.MakeFolder("cp0"), TestHost.MakeFolder("cp1"))
        Using form As MainForm = TestHost.Open()
            ' Answers go in order: Pick fills and confirms HostCopyDialog, then the question that
            ' follows is answered Yes; shown(1) is that question's text.
            Dim shown = TestHost.Answer(Sub() TestHost.Click(form, "menuHostCopy"), Function(f) Pick(f, 0, 1), TestHost.Press(DialogResult.Yes))
            Assert.Equal("h1に切り換えますか?", shown(1))
            form.Close()
        End Using
        Dim hosts As DsaFtp.AppHostSettings() = Saved().Hosts
        ' The target keeps its own name h1 but takes the source's StartPathL; comparing the two
        ' arrays checks both in one assertion.
        Assert.Equal(New String() {"h1", hosts(0).StartPathL}, New String() {hosts(1).HostName, hosts(1).StartPathL})
    End Sub

    <Fact>
    Public Sub CopyOntoItselfIsRefusedAndChangesNothing()
        SaveHosts(TestHost.MakeFolder("self0"), TestHost.MakeFolder("self1"))
        ' Captured before the form opens, so any write made by the form's own start-up would also
        ' show as a difference.
        Dim before As Byte() = File.ReadAllBytes(SettingsFile)
        Using form As MainForm = TestHost.Open()
            ' the dialog stays open after the refusal; cancel it once the message has closed
            Dim shown = TestHost.Answer(Sub() TestHost.Click(form, "menuHostCopy"), Function(f) Pick(f, 1, 1),
                                        Function(f) Later(Application.OpenForms.OfType(Of HostCopyDialog)().Single(), DialogResult.Cancel, DialogResult.OK))
            ' The refusal comes second, after the copy dialog itself; the third answer dismisses
            ' it with OK and cancels the dialog later.
            Assert.Equal("同じホストに切り換えることはできません.", shown(1))
            Assert.Equal(before, File.ReadAllBytes(SettingsFile))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SelectedHostListsItsStartFolderAndIsKeptAcrossARestart()
        ' Only host 1's folder holds a file, so the local list shows which host's start folder is
        ' open.
        Dim dir1 As String = TestHost.MakeFolder("sel1")
        File.WriteAllText(Path.Combine(dir1, "one.txt"), "1")
        SaveHosts(TestHost.MakeFolder("sel0"), dir1)
        Using form As MainForm = TestHost.Open()
            HostCombo(form).SelectedIndex = 0
            Assert.Empty(TestHost.LocalNames(form))
            HostCombo(form).SelectedIndex = 1
            Assert.Equal(New String() {"one.txt"}, TestHost.LocalNames(form))
            form.Close()
        End Using
        ' No settings are written between the two opens, so the selected index that comes back
        ' must have been kept when the first form closed.
        Using form As MainForm = TestHost.Open()
            Assert.Equal(1, HostCombo(form).SelectedIndex)
            Assert.Equal(New String() {"one.txt"}, TestHost.LocalNames(form))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SetupWithOkSavesEveryFieldAndConnectDecryptsThePasswordTyped()
        Dim dir As String = TestHost.MakeFolder("edit")
        File.WriteAllText(Path.Combine(dir, "e.txt"), "e")
        TestHost.SaveHost(TestHost.MakeFolder("edit0"))
        Using form As MainForm = TestHost.Open()
            ' Fill clicks OK itself and returns OK as this dialog's answer.
            TestHost.Answer(Sub() TestHost.Click(form, "menuHostSetup"), Function(f) Fill(f, dir))
            Assert.Equal("srv", HostCombo(form).Text)
            Assert.Equal(New String() {"e.txt"}, TestHost.LocalNames(form))
            ' connecting to a closed port fails, after the password has been decrypted and handed to the client
            TestHost.Answer(Sub() TestHost.Click(form, "menuHostConnect"), TestHost.Press(DialogResult.OK))
            ' ftpCom is a private field read through reflection; renaming it in MainForm breaks
            ' this test.
            Dim client As FtpClient = CType(GetType(MainForm).GetField("ftpCom", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), FtpClient)
            Assert.Equal("pa55 word", client.GetPassword())
            form.Close()
        End Using
        Dim host As DsaFtp.AppHostSettings = Saved().Hosts(0)
        ' The stored form must differ from the typed text; its exact value depends on DesCipher.
        Assert.NotEqual("pa55 word", host.EncryptedPassword)
        ' The expected values mirror Fill's inputs; fields Fill leaves alone, such as StartPathH
        ' and ConnectMode, are not checked.
        Assert.Equal(New Object() {"srv", "127.0.0.1", "bob", 47021, dir, "office", AwSecurityMode.TLS, AwFtpsType.Implicit, True},
                     New Object() {host.HostName, host.Host, host.User, host.PortNumber, host.StartPathL, host.EntryName, host.SecurityMode, host.FtpsType, host.DataEncryption})
    End Sub

    <Fact>
    Public Sub SetupCancelLeavesSettingsAsTheyWere()
        TestHost.SaveHost(TestHost.MakeFolder("cancel"))
        Dim before As Byte() = File.ReadAllBytes(SettingsFile)
        Using form As MainForm = TestHost.Open()
            ' TypeInto changes the name and then answers Cancel, so the OK handler never runs.
            TestHost.Answer(Sub() TestHost.Click(form, "menuHostSetup"), Function(f) TypeInto(f, "textHostName", "changed", DialogResult.Cancel))
            ' The in-memory host is checked as well as the file, since the dialog edits the live
            ' object only on OK.
            Assert.Equal("test", SettingsHolder.Current.Hosts(0).HostName)
            Assert.Equal(before, File.ReadAllBytes(SettingsFile))
            form.Close()
        End Using
    End Sub

    ''' <summary>Writes Settings.xml with hosts h0, h1, ... whose local start folders are dirs.</summary>
    Private Shared Sub SaveHosts(ByVal ParamArray dirs As String())
        Dim settings As New DsaFtp.AppSettings()
        ' The index overload of Select numbers the hosts, so dirs "a", "b" give h0 starting in "a"
        ' and h1 in "b"; every other field keeps its class default.
        settings.Hosts = dirs.Select(Function(d, i) New DsaFtp.AppHostSettings() With {.HostName = "h" & i, .StartPathL = d}).ToArray()
        SettingsHolder.XmlStore.Save(settings)
    End Sub

    Private Shared Function Saved() As DsaFtp.AppSettings
        ' Load returns Object, hence the cast.
        Return CType(SettingsHolder.XmlStore.Load(), DsaFtp.AppSettings)
    End Function

    Private Shared Function HostCombo(ByVal form As Form) As ToolStripComboBox
        ' The combo is a ToolStrip item rather than a control, so it is reached through
        ' toolStrip1's Items by name.
        Return CType(TestHost.Find(Of ToolStrip)(form, "toolStrip1").Items("toolStripComboHost"), ToolStripComboBox)
    End Function

    Private Shared Function HostNames(ByVal form As Form) As String()
        Return HostCombo(form).Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>Chooses source and target in HostCopyDialog and presses OK.</summary>
    Private Shared Function Pick(ByVal dialog As Form, ByVal source As Integer, ByVal target As Integer) As DialogResult
        TestHost.Find(Of ComboBox)(dialog, "comboIPAddress1").SelectedIndex = source
        TestHost.Find(Of ComboBox)(dialog, "comboIPAddress2").SelectedIndex = target
        ' None leaves the dialog open for Answer; the OK arrives later, so whatever message the
        ' dialog's OK handler shows can be taken by Answer's next answer.
        Return Later(dialog, DialogResult.OK, DialogResult.None)
    End Function

    ''' <summary>Presses result on dialog a moment after this answer (which returns answer) is done.</summary>
    Private Shared Function Later(ByVal dialog As Form, ByVal result As DialogResult, ByVal answer As DialogResult) As DialogResult
        ' Setting DialogResult on a modal form closes it with that result.
        TestHost.Later(Sub() dialog.DialogResult = result)
        Return answer
    End Function

    Private Shared Function TypeInto(ByVal dialog As Form, ByVal box As String, ByVal text As String, ByVal result As DialogResult) As DialogResult
        TestHost.Find(Of TextBox)(dialog, box).Text = text
        Return result
    End Function

    ''' <summary>Fills HostEditDialog and presses its OK button.</summary>
    Private Shared Function Fill(ByVal dialog As Form, ByVal dir As String) As DialogResult
        ' Control names and values alternate, so the loop below reads them in pairs and the array
        ' length must stay even.
        Dim texts As String() = {"textHostName", "srv", "textHost", "127.0.0.1", "textUser", "bob", "textPassword", "pa55 word", "textStartPathL", dir, "textEntryName", "office"}
        For i As Integer = 0 To texts.Length - 1 Step 2
            TypeInto(dialog, texts(i), texts(i + 1), DialogResult.OK)
        Next
        TestHost.Find(Of NumericUpDown)(dialog, "numericPort").Value = 47021
        TestHost.Find(Of ComboBox)(dialog, "comboSecurityMode").SelectedIndex = CInt(AwSecurityMode.TLS)
        TestHost.Find(Of ComboBox)(dialog, "comboFtpsType").SelectedIndex = CInt(AwFtpsType.Implicit)
        TestHost.Find(Of CheckBox)(dialog, "checkDataEncryption").Checked = True
        ' PerformClick runs the dialog's OK handler, which writes and saves the host before this
        ' answer returns.
        TestHost.Find(Of Button)(dialog, "buttonOK").PerformClick()
        Return DialogResult.OK
    End Function

End Class
