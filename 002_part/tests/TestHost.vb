''' <summary>
'''   Starts the program's main window on settings that a test writes beside the program.
''' </summary>
Public Module TestHost

    Public Function MakeFolder(ByVal name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "apptests", name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Writes Settings.xml with one host whose local start folder is dir.</summary>
    Public Sub SaveHost(ByVal dir As String)
        Dim settings As New DsaFtp.AppSettings()
        settings.Hosts = New DsaFtp.AppHostSettings() {New DsaFtp.AppHostSettings()}
        settings.Hosts(0).HostName = "test"
        settings.Hosts(0).StartPathL = dir
        SettingsHolder.XmlStore.Save(settings)
    End Sub

    Public Function Open() As MainForm
        Dim form As New MainForm()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Public Function LocalNames(ByVal form As Form) As String()
        Dim names As New List(Of String)
        For Each item As ListViewItem In Find(Of ListView)(form, "listViewL").Items
            names.Add(item.Text)
        Next
        Return names.ToArray()
    End Function

End Module
