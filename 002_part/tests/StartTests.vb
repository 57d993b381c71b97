''' <summary>
'''   The main window starts on the selected host's local start folder and keeps its size across a restart.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainFormListsTheStartFolderAndRestoresItsSize()
        Dim dir As String = TestHost.MakeFolder("start")
        File.WriteAllText(Path.Combine(dir, "a.txt"), "abc")
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        TestHost.SaveHost(dir)

        Using form As MainForm = TestHost.Open()
            Assert.Equal(New String() {"sub", "a.txt"}, TestHost.LocalNames(form))
            form.Size = New Drawing.Size(700, 500)
            Application.DoEvents()
            form.Close()
        End Using

        Using form As MainForm = TestHost.Open()
            Assert.Equal(New Drawing.Size(700, 500), form.Size)
            form.Close()
        End Using
    End Sub

End Class
