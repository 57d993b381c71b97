''' <summary>
'''   "Show permissions as numbers" and the transfer mode are kept in Settings.xml across a restart.
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' The combo box is an item of toolStrip1, not a control, so it is found through the strip's
    ''' Items.Find searching all children, and the first match is taken.
    ''' </summary>
    Private Shared Function TransferMode(ByVal form As Form) As ToolStripComboBox
        Return CType(TestHost.Find(Of ToolStrip)(form, "toolStrip1").Items.Find("toolStripComboTransferMode", True)(0), ToolStripComboBox)
    End Function

    <Fact>
    Public Sub PermissionNumbersAndTransferModeAreKeptAcrossARestart()
        TestHost.SaveHost(TestHost.MakeFolder("options"))
        Using form As MainForm = TestHost.Open()
            TestHost.MenuItem(form, "menuToolPermissionNumber").PerformClick()
            ' Index 2 is expected to be stored as AwTransferMode.Binary.
            TransferMode(form).SelectedIndex = 2
            form.Close()
        End Using

        ' The form is closed first, so the file read here holds what closing saved.
        Dim saved As DsaFtp.AppSettings = CType(SettingsHolder.XmlStore.Load(), DsaFtp.AppSettings)
        Assert.Equal(AwPermissionFormat.Number, saved.Common.PermissionFormat)
        Assert.Equal(AwTransferMode.Binary, saved.Common.TransferMode)
        ' A second form reads the same Settings.xml and must restore the tick and index 2.
        Using form As MainForm = TestHost.Open()
            Assert.True(TestHost.MenuItem(form, "menuToolPermissionNumber").Checked)
            Assert.Equal(2, TransferMode(form).SelectedIndex)
            form.Close()
        End Using
    End Sub

End Class
