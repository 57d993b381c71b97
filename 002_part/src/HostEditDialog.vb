''' <summary>
''' Edits one host of the shared settings in place. The constructor copies
''' SettingsHolder.Current.Hosts(hostIndex) into the controls and decrypts the password with
''' MainForm.PasswordKey. The OK handler writes every control back into that same object, encrypts
''' the password again, saves the whole settings through SettingsHolder.XmlStore and sets the flag
''' that HasChanges reports. Only the OK handler writes, so a dialog closed any other way leaves
''' both the object and the file as they were.
''' </summary>
Public NotInheritable Class HostEditDialog
    Inherits System.Windows.Forms.Form

    Private hostIndex As Integer
    Private isChanged As Boolean

    ''' <summary>
    '''   Shows the settings of SettingsHolder.Current.Hosts(hostIndex).
    ''' </summary>
    Public Sub New(ByVal hostIndex As Integer)
        Me.InitializeComponent()
        Me.hostIndex = hostIndex

        Dim host As DsaFtp.AppHostSettings = SettingsHolder.Current.Hosts(hostIndex)
        Me.textHostName.Text = host.HostName
        Me.textHost.Text = host.Host
        Me.textUser.Text = host.User
        Me.textPassword.Text = DesCipher.DecryptString(host.EncryptedPassword, MainForm.PasswordKey, System.Text.Encoding.Default)
        ' Setting a NumericUpDown's Value outside its Minimum..Maximum throws, so a stored port or
        ' interval outside the control's range stops the dialog from being built.
        Me.numericPort.Value = host.PortNumber
        Me.comboConnectMode.SelectedIndex = CInt(host.ConnectMode)
        ' The extensions are joined with spaces here and split on spaces and commas on OK, so a
        ' typed "txt, htm" is stored as {"txt", "htm"}.
        Me.textAsciiExtensions.Text = String.Join(" ", host.AsciiExtensions)
        Me.checkConnectionCheck.Checked = host.ConnectionCheckEnabled
        Me.numericConnectionCheckInterval.Value = host.ConnectionCheckInterval
        Me.comboSecurityMode.SelectedIndex = CInt(host.SecurityMode)
        Me.comboFtpsType.SelectedIndex = CInt(host.FtpsType)
        Me.checkDataEncryption.Checked = host.DataEncryption
        Me.textStartPathL.Text = host.StartPathL
        Me.textStartPathH.Text = host.StartPathH
        Me.checkConnectDialup.Checked = host.ConnectDialup
        Me.textEntryName.Text = host.EntryName
    End Sub

    ''' <summary>
    '''   True once OK has written the settings.
    ''' </summary>
    Public Function HasChanges() As Boolean
        Return Me.isChanged
    End Function

    Private Sub buttonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        ' This is the live object, not a copy: each assignment below takes effect in memory at
        ' once, before the save.
        Dim host As DsaFtp.AppHostSettings = SettingsHolder.Current.Hosts(Me.hostIndex)
        host.HostName = Me.textHostName.Text
        host.Host = Me.textHost.Text
        host.User = Me.textUser.Text
        ' This uses the same key and encoding as the decrypt in the constructor; the two must
        ' change together or stored passwords stop reading back.
        host.EncryptedPassword = DesCipher.EncryptString(Me.textPassword.Text, MainForm.PasswordKey, System.Text.Encoding.Default)
        host.PortNumber = CInt(Me.numericPort.Value)
        host.ConnectMode = CType(Me.comboConnectMode.SelectedIndex, AwConnectMode)
        host.AsciiExtensions = Me.textAsciiExtensions.Text.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
        host.ConnectionCheckEnabled = Me.checkConnectionCheck.Checked
        host.ConnectionCheckInterval = CInt(Me.numericConnectionCheckInterval.Value)
        host.SecurityMode = CType(Me.comboSecurityMode.SelectedIndex, AwSecurityMode)
        host.FtpsType = CType(Me.comboFtpsType.SelectedIndex, AwFtpsType)
        host.DataEncryption = Me.checkDataEncryption.Checked
        host.StartPathL = Me.textStartPathL.Text
        host.StartPathH = Me.textStartPathH.Text
        host.ConnectDialup = Me.checkConnectDialup.Checked
        host.EntryName = Me.textEntryName.Text
        SettingsHolder.XmlStore.Save(SettingsHolder.Current)
        ' The flag is set only after Save returns, so if Save throws, the host is already changed
        ' in memory while HasChanges still reports False.
        Me.isChanged = True
    End Sub

End Class
