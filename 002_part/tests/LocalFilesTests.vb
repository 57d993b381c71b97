''' <summary>
'''   Jobs 4-6: the local list opens, goes up, browses and refreshes; makes, deletes and renames folders and files;
'''   sizes the selection; selects all and sizes its columns.
''' </summary>
Public Class LocalFilesTests

    ''' <summary>A start folder holding sub (inner.txt, deeper/x.bin) and a.txt, and the main window on it.</summary>
    Private Function OpenOnFolder(ByRef dir As String) As MainForm
        ' dir is ByRef so that the test receives the folder it has to inspect.
        dir = TestHost.MakeFolder("local")
        File.WriteAllText(Path.Combine(dir, "a.txt"), "abc")
        Directory.CreateDirectory(Path.Combine(dir, "sub", "deeper"))
        File.WriteAllText(Path.Combine(dir, "sub", "inner.txt"), "abc")
        ' VB array bounds are inclusive, so this writes 2000 zero bytes.
        File.WriteAllBytes(Path.Combine(dir, "sub", "deeper", "x.bin"), New Byte(1999) {})
        ' Saving the host with dir as its start folder is what makes Open list dir.
        TestHost.SaveHost(dir)
        Return TestHost.Open()
    End Function

    ''' <summary>Selects names in the focused local list, as clicks on them do; the commands follow both.</summary>
    Private Sub SelectOnly(ByVal form As Form, ByVal ParamArray names As String())
        FocusList(form)
        TestHost.Find(Of ListView)(form, "listViewL").SelectedItems.Clear()
        For Each item As ListViewItem In TestHost.Find(Of ListView)(form, "listViewL").Items
            ' A name counts as selected when IndexOf finds it; with no names given, every item
            ' ends up unselected.
            item.Selected = Array.IndexOf(names, item.Text) >= 0
        Next
    End Sub

    Private Sub FocusList(ByVal form As Form)
        ' Activate and DoEvents let the focus messages arrive; the assertion fails early if the
        ' list could not take focus, since the commands act on the focused list.
        form.Activate()
        TestHost.Find(Of ListView)(form, "listViewL").Focus()
        Application.DoEvents()
        Assert.True(TestHost.Find(Of ListView)(form, "listViewL").Focused)
    End Sub

    Private Sub PressKey(ByVal form As Form, ByVal key As Keys)
        ' OnKeyDown is Protected, so it is invoked through reflection to hand a key straight to
        ' the list's KeyDown handlers without real keyboard input.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(TestHost.Find(Of ListView)(form, "listViewL"), New Object() {New KeyEventArgs(key)})
    End Sub

    ''' <summary>Answers a NameDialog with the name typed and OK.</summary>
    Private Function Typed(ByVal name As String) As Func(Of Form, DialogResult)
        Return Function(f As Form)
                   ' NameDialog uses this one box for folder names, file names and renames alike.
                   TestHost.Find(Of TextBox)(f, "textDirName").Text = name
                   Return DialogResult.OK
               End Function
    End Function

    <Fact>
    Public Sub OpensAFolderOrAFileBrowsesGoesUpAndRefreshes()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            SelectOnly(form, "sub")
            TestHost.Click(form, "menuCommandOpen")
            ' Opening a folder lists its contents, with folders before files.
            Assert.Equal(New String() {"deeper", "inner.txt"}, TestHost.LocalNames(form))
            SelectOnly(form, "inner.txt")
            TestHost.Click(form, "menuCommandOpen")
            ' Opening a file leaves the local list on the same folder.
            Assert.Equal(New String() {"deeper", "inner.txt"}, TestHost.LocalNames(form))

            TestHost.Find(Of Button)(form, "buttonBrowseL").PerformClick()
            Assert.Equal(Path.Combine(dir, "sub"), TestHost.Find(Of TextBox)(form, "listTextL").Text)
            Assert.Equal(dir, New FolderBrowser().SelectFolder(dir, "参照するフォルダを選択してください", String.Empty))

            ' Going up returns to dir, again with the folder listed before the file.
            TestHost.Find(Of Button)(form, "buttonUpL").PerformClick()
            Assert.Equal(New String() {"sub", "a.txt"}, TestHost.LocalNames(form))

            ' A file made outside the program shows up only after the Update command.
            File.WriteAllText(Path.Combine(dir, "b.txt"), "")
            TestHost.Click(form, "menuToolUpdate")
            Assert.Equal(New String() {"sub", "a.txt", "b.txt"}, TestHost.LocalNames(form))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MakesAFolderAndAFileWithThePromptInTheDialog()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            SelectOnly(form, "a.txt")
            ' shown(0) is the caption of the name dialog.
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuCommandDirectoryNew"), Typed("made"))
            Assert.Equal("フォルダ作成", shown(0))
            ' The selection is set again because the list has been read anew after the folder was
            ' made.
            SelectOnly(form, "a.txt")
            TestHost.Answer(Sub() TestHost.Click(form, "menuCommandFileNew"), Typed("note.txt"))
            Assert.True(Directory.Exists(Path.Combine(dir, "made")))
            Assert.True(File.Exists(Path.Combine(dir, "note.txt")))
            ' Folders come first and then files, each group by name: made, sub, a.txt, note.txt.
            Assert.Equal(New String() {"made", "sub", "a.txt", "note.txt"}, TestHost.LocalNames(form))

            SelectOnly(form, "a.txt")
            ' A file cannot take the name of the existing folder sub; the second window shown is
            ' that refusal, answered OK.
            shown = TestHost.Answer(Sub() TestHost.Click(form, "menuCommandFileNew"), Typed("sub"), TestHost.Press(DialogResult.OK))
            Assert.Equal("作成できませんでした。同名のファイルが存在する可能性があります", shown(1))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DeletesTheSelectionOnlyWhenConfirmed()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            SelectOnly(form, "sub", "a.txt")
            ' The Delete key asks the same question as the menu; answering No leaves sub on disk.
            Dim shown As List(Of String) = TestHost.Answer(Sub() PressKey(form, Keys.Delete), TestHost.Press(DialogResult.No))
            Assert.Equal("本当に削除してよろしいですか？", shown(0))
            Assert.True(Directory.Exists(Path.Combine(dir, "sub")))

            ' A folder gone since the list was read is reported, and the rest of the selection is still deleted.
            Directory.CreateDirectory(Path.Combine(dir, "gone"))
            TestHost.Click(form, "menuToolUpdate")
            ' gone stays in the list but no longer exists on disk when the delete runs.
            Directory.Delete(Path.Combine(dir, "gone"))
            SelectOnly(form, "gone", "sub", "a.txt")
            TestHost.Answer(Sub() TestHost.Click(form, "menuCommandDelete"), TestHost.Press(DialogResult.Yes))
            Assert.False(Directory.Exists(Path.Combine(dir, "sub")))
            Assert.False(File.Exists(Path.Combine(dir, "a.txt")))
            ' The empty list shows that sub and a.txt were removed despite the failure on gone,
            ' which is logged as the last line.
            Assert.Empty(TestHost.LocalNames(form))
            Assert.EndsWith("転送エラーが発生しました。" & vbCrLf, TestHost.Find(Of TextBox)(form, "textLog").Text)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RenamesAFileAndRefusesAnEmptyOrExistingName()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            SelectOnly(form, "a.txt")
            TestHost.Answer(Sub() TestHost.Click(form, "menuCommandRename"), Typed("b.txt"))
            Assert.Equal(New String() {"sub", "b.txt"}, TestHost.LocalNames(form))
            ' The renamed file keeps its contents.
            Assert.Equal("abc", File.ReadAllText(Path.Combine(dir, "b.txt")))

            SelectOnly(form, "b.txt")
            ' As with a new file, renaming onto the name of the existing folder sub is refused.
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuCommandRename"), Typed("sub"), TestHost.Press(DialogResult.OK))
            Assert.Equal("作成できませんでした。同名のファイルが存在する可能性があります", shown(1))

            ' OK is pressed on a timer of its own, so that the refusal can be answered; then the dialog is cancelled.
            SelectOnly(form, "b.txt")
            shown = TestHost.Answer(Sub() TestHost.Click(form, "menuCommandRename"),
                                    Function(f As Form)
                                        ' Two spaces draw the message asking for a name, the same
                                        ' as an empty box.
                                        TestHost.Find(Of TextBox)(f, "textDirName").Text = "  "
                                        TestHost.Later(Sub() f.DialogResult = DialogResult.OK)
                                        Return DialogResult.None
                                    End Function,
                                    Function(f As Form)
                                        ' The refusal leaves NameDialog open, so it is cancelled
                                        ' on a later tick while OK closes the message.
                                        TestHost.Later(Sub() Application.OpenForms.OfType(Of NameDialog)().First().DialogResult = DialogResult.Cancel)
                                        Return DialogResult.OK
                                    End Function)
            Assert.Equal("「フォルダ名」を入力してください。", shown(1))
            ' Both refusals leave the names unchanged.
            Assert.Equal(New String() {"sub", "b.txt"}, TestHost.LocalNames(form))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SizesTheSelectionCountingFoldersRecursively()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            SelectOnly(form, "sub", "a.txt")
            Dim shown As List(Of String) = TestHost.Answer(Sub() TestHost.Click(form, "menuCommandSize"), TestHost.Press(DialogResult.OK))
            ' Folders are counted recursively and only files are counted: a.txt 3 + inner.txt 3 +
            ' deeper/x.bin 2000 = 2006 bytes in 3 files, shown as 2 KB.
            Assert.Equal("ファイル数：3  合計サイズ：2 KB" & Chr(13), shown(0))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SelectsAllAndFitsTheColumnsToTheNames()
        Dim dir As String = Nothing
        Using form As MainForm = OpenOnFolder(dir)
            ' An 84-character name, so the column has to grow to fit it.
            Dim longName As String = New String("n"c, 80) & ".txt"
            File.WriteAllText(Path.Combine(dir, longName), "")
            TestHost.Click(form, "menuToolUpdate")
            ' With no names given, this focuses the list with nothing selected, so the count below
            ' comes from Ctrl+A alone.
            SelectOnly(form)
            ' The modifier and key are combined into one key value, as KeyEventArgs expects.
            PressKey(form, Keys.Control Or Keys.A)
            Dim list As ListView = TestHost.Find(Of ListView)(form, "listViewL")
            ' The three items are sub, a.txt and the long name.
            Assert.Equal(3, list.SelectedItems.Count)

            TestHost.Click(form, "menuToolColumn")
            ' The column must be at least as wide as the rendered long name; the actual width is
            ' the failure message.
            Assert.True(list.Columns(0).Width >= TextRenderer.MeasureText(longName, list.Font).Width, list.Columns(0).Width.ToString())
            form.Close()
        End Using
    End Sub

End Class
