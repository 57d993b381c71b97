' Every test opens the one MainForm on the one Settings.xml and App.ini beside the program, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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

    ''' <summary>
    '''   Runs action; each modal window that it opens is answered in turn by the next of answers, which may fill the
    '''   window's boxes and returns the button to press. Returns the text that each window showed.
    ''' </summary>
    Public Function Answer(ByVal action As Action, ByVal ParamArray answers As Func(Of Form, DialogResult)()) As List(Of String)
        Dim shown As New List(Of String)
        Dim seen As New List(Of Form)
        Dim timer As New Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal AndAlso f.Visible AndAlso Not seen.Contains(f) AndAlso seen.Count < answers.Length Then
                                           seen.Add(f)
                                           Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           shown.Add(If(field Is Nothing, f.Text, CStr(field.GetValue(f))))
                                           f.DialogResult = answers(seen.Count - 1)(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return shown
    End Function

    Public Function Press(ByVal result As DialogResult) As Func(Of Form, DialogResult)
        Return Function(f As Form) result
    End Function

    Public Function MenuItem(ByVal form As Form, ByVal name As String) As ToolStripMenuItem
        For Each top As ToolStripMenuItem In Find(Of MenuStrip)(form, "MenuStrip1").Items
            If top.DropDownItems.ContainsKey(name) Then Return CType(top.DropDownItems(name), ToolStripMenuItem)
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal form As Form, ByVal name As String)
        MenuItem(form, name).PerformClick()
    End Sub

    ''' <summary>
    '''   Runs act once on a timer of its own, so that a window that it opens can be answered meanwhile (Mono runs a
    '''   dialog's closing inside the DialogResult setter, where the tick of Answer cannot answer it).
    ''' </summary>
    Public Sub Later(ByVal act As Action)
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   act()
                               End Sub
        timer.Start()
    End Sub

End Module
