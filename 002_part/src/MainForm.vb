Imports System.IO
Imports System.Text
Imports Asterworld.Ftp

''' <summary>
''' The main windows of this application.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class MainForm

#Region "Private Fields"

    Private sessionHostIndex As Integer
    Private dummyFileDirectorPath As String = Application.StartupPath & "\DummyFiles\"
    Private ftpCom As FtpClient = New FtpClient
    Private connectHandler As RasDialer = New RasDialer
    Friend Const PasswordKey As String = "DsaFtpPw"
    Private currentDirL As String = String.Empty
    Private currentDirH As String = String.Empty
    Private isTransfering As Boolean
    Private isAbort As Boolean
    Private contextMenuStrip1 As ContextMenuStrip = New ContextMenuStrip
    Private contextMenuStrip2 As ContextMenuStrip = New ContextMenuStrip

#End Region

#Region "Form Procedures"

    Sub New()
        'Form controls are created in this method.
        Me.InitializeComponent()
    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Initialize this form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The form stays hidden while settings, event handlers, columns, menus and the saved
        ' layout are applied, and is shown only at the end of this handler.
        Me.Visible = False

        '-- Prepare the current host settings.
        Me.LoadHostSettings()

        '-- Setup FTP client events.
        ftpCom.AddCommandSent(New LogHandler(AddressOf ftpCom_CommandSent))
        ftpCom.AddResponseReceived(New LogHandler(AddressOf ftpCom_ResponseReceived))
        ' Progress events drive the status-bar progress bar and label through ftpCom_Progress, and
        ' StatusChanged re-runs SetButtonState so the enabled commands follow the client's state;
        ' all four handlers are registered before any connection is opened, so the first commands
        ' of a session are logged too.
        ftpCom.AddProgress(New ProgressHandler(AddressOf ftpCom_Progress))
        ftpCom.AddStatusChanged(New EventHandler(AddressOf ftpCom_StatusChanged))

        '-- Create temp directory.
        If Not System.IO.Directory.Exists(dummyFileDirectorPath) Then
            ' Created once at start-up; FormClosing empties it but leaves the folder itself in
            ' place.
            System.IO.Directory.CreateDirectory(dummyFileDirectorPath)
        End If

        '-- Restore window state.
        Dim windowStore As New WindowStateStore()
        windowStore.RestoreState(Me)
        windowStore.RestoreLocation(Me)
        windowStore.RestoreSize(Me)
        ' The minimum pane sizes are set before the splitter positions from the ini file are
        ' applied further down.
        Me.Sep1.Panel1MinSize = 200
        Me.Sep1.Panel2MinSize = 50
        Me.splitContainerMain.Panel1MinSize = 200
        Me.splitContainerMain.Panel2MinSize = 200

        '-- Make columns. 
        Me.listViewL.Columns.Add("ファイル名")
        Me.listViewL.Columns.Add("サイズ")
        Me.listViewL.Columns.Add("拡張子")
        Me.listViewL.Columns.Add("更新日")
        ' Column 1 holds the size and is right-aligned so digit groups line up; the four local
        ' columns take the name, size, extension and date that ListFolder writes for each entry.
        Me.listViewL.Columns(1).TextAlign = HorizontalAlignment.Right

        '-- Make columns.
        Me.listViewH.Columns.Add("ファイル名")
        Me.listViewH.Columns.Add("サイズ")
        Me.listViewH.Columns.Add("拡張子")
        Me.listViewH.Columns.Add("更新日")
        ' listViewH gets two extra columns for the attribute text and the owner, in the order
        ' ListRemoteFolder adds its sub-items.
        Me.listViewH.Columns.Add("属性")
        Me.listViewH.Columns.Add("所有者")
        Me.listViewH.Columns(1).TextAlign = HorizontalAlignment.Right

        '-- Context menu.
        Me.contextMenuStrip1.Items.Clear()
        ' Items go in a fixed order: open, up, separator, upload, download, separator, new folder,
        ' new file, delete, rename, permission, size, separator, refresh. That gives indexes 0 to
        ' 13, which SetButtonState relies on. Each item reuses the main menu item's text and Click
        ' handler, so both menus run the same code.
        Me.contextMenuStrip1.Items.Add(Me.menuCommandOpen.Text, Nothing, AddressOf menuCommandOpen_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandUp.Text, Nothing, AddressOf menuCommandUp_Click)
        Me.contextMenuStrip1.Items.Add("-")
        Me.contextMenuStrip1.Items.Add(Me.menuCommandUpload.Text, Nothing, AddressOf menuCommandUpload_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandDownload.Text, Nothing, AddressOf menuCommandDownload_Click)
        Me.contextMenuStrip1.Items.Add("-")
        Me.contextMenuStrip1.Items.Add(Me.menuCommandDirectoryNew.Text, Nothing, AddressOf menuCommandDirectoryNew_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandFileNew.Text, Nothing, AddressOf menuCommandFileNew_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandDelete.Text, Nothing, AddressOf menuCommandDelete_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandRename.Text, Nothing, AddressOf menuCommandRename_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandPermission.Text, Nothing, AddressOf menuCommandPermission_Click)
        Me.contextMenuStrip1.Items.Add(Me.menuCommandSize.Text, Nothing, AddressOf menuCommandSize_Click)
        Me.contextMenuStrip1.Items.Add("-")
        Me.contextMenuStrip1.Items.Add(Me.menuToolUpdate.Text, Nothing, AddressOf menuToolUpdate_Click)

        ' Both lists share one menu; each handler decides which side is meant by checking which
        ' ListView has focus.
        Me.listViewL.ContextMenuStrip = Me.contextMenuStrip1
        Me.listViewH.ContextMenuStrip = Me.contextMenuStrip1

        '-- Context menu.
        Me.contextMenuStrip2.Items.Clear()
        ' The log area gets its own menu with only the save and clear commands.
        Me.contextMenuStrip2.Items.Add(Me.menuToolLogSave.Text, Nothing, AddressOf menuToolLogSave_Click)
        Me.contextMenuStrip2.Items.Add(Me.menuToolLogClear.Text, Nothing, AddressOf menuToolLogClear_Click)
        Me.textLog.ContextMenuStrip = Me.contextMenuStrip2

        '-- Show the host list.
        Me.LoadHostItems()

        '-- Change permission return value.
        If SettingsHolder.Current.Common.PermissionFormat = AwPermissionFormat.Number Then
            ' The check mark mirrors the saved permission format; FormClosing writes it back from
            ' the check state.
            Me.menuToolPermissionNumber.Checked = True
        Else
            Me.menuToolPermissionNumber.Checked = False
        End If

        '-- Change transfer mode list.
        Me.toolStripComboTransferMode.SelectedIndex = CInt(SettingsHolder.Current.Common.TransferMode)

        '-- Resume gui.
        Try
            ' All saved layout values are read inside one Try, each with a fallback; a value that
            ' fails to parse or apply stops the remaining reads, and whatever was already applied
            ' stays.
            Dim ini As IniFile = New IniFile()
            ' Setting SelectedIndex raises toolStripComboHost_SelectedIndexChanged, which sets
            ' sessionHostIndex and currentDirL from the host's StartPathL; an index beyond the
            ' host list throws and ends the restore here.
            Me.toolStripComboHost.SelectedIndex = Integer.Parse(ini.ReadValue(Me.Name, "LastUsedHost", "0"))
            Me.Sep1.SplitterDistance = Integer.Parse(ini.ReadValue(Me.Name, "ToolWindow", Me.Sep1.SplitterDistance.ToString))
            Me.splitContainerMain.SplitterDistance = Integer.Parse(ini.ReadValue(Me.Name, "ListWindow", Me.splitContainerMain.SplitterDistance.ToString))
            Dim n As ColumnHeader
            For Each n In Me.listViewL.Columns
                ' A width of -2 makes a WinForms ListView column size itself to its header; it is
                ' the fallback when no width was saved.
                n.Width = Integer.Parse(ini.ReadValue(Me.Name, "ListColumnL" + n.Index.ToString, "-2"))
            Next
            For Each n In Me.listViewH.Columns
                n.Width = Integer.Parse(ini.ReadValue(Me.Name, "ListColumnH" + n.Index.ToString, "-2"))
            Next
        Catch
        End Try

        '-- Display.
        Me.ListFolder()
        Me.SetButtonState()

        ' The form becomes visible only after both the local list and the command states are in
        ' place.
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Terminate this Form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' A False result means the user declined to end the open dial-up or FTP session, so the
        ' close is cancelled and nothing below is saved.
        If Not Me.ConnectClose(True) Then
            e.Cancel = True
            Exit Sub
        End If

        '-- Writing general settings.
        If Me.menuToolPermissionNumber.Checked Then
            SettingsHolder.Current.Common.PermissionFormat = AwPermissionFormat.Number
        Else
            SettingsHolder.Current.Common.PermissionFormat = AwPermissionFormat.Text
        End If
        ' The transfer-mode combo index is stored directly as an AwTransferMode, the reverse of
        ' the CInt conversion in Form1_Load, so the combo's item order must match the enum's
        ' values.
        SettingsHolder.Current.Common.TransferMode = CType(Me.toolStripComboTransferMode.SelectedIndex, AwTransferMode)
        SettingsHolder.XmlStore.Save(SettingsHolder.Current)

        '-- Save window state.
        Dim tempFiles As String()
        Dim windowStore As New WindowStateStore
        windowStore.SaveState(Me)
        windowStore.SaveLocation(Me)
        windowStore.SaveSize(Me)

        ' These are the same ini keys Form1_Load reads; column widths are keyed by column index,
        ' for example ListColumnH5 for the owner column.
        Dim ini As IniFile = New IniFile()
        ini.WriteValue(Me.Name, "LastUsedHost", Me.toolStripComboHost.SelectedIndex.ToString)
        ini.WriteValue(Me.Name, "ToolWindow", Me.Sep1.SplitterDistance.ToString)
        ini.WriteValue(Me.Name, "ListWindow", Me.splitContainerMain.SplitterDistance.ToString)
        Dim n As ColumnHeader
        For Each n In Me.listViewL.Columns
            ini.WriteValue(Me.Name, "ListColumnL" + n.Index.ToString, n.Width.ToString)
        Next
        For Each n In Me.listViewH.Columns
            ini.WriteValue(Me.Name, "ListColumnH" + n.Index.ToString, n.Width.ToString)
        Next

        '-- Delete temp files.
        tempFiles = Directory.GetFiles(dummyFileDirectorPath)
        Dim s As String
        ' Each scratch file is deleted on its own; one that cannot be deleted is skipped without
        ' stopping the rest.
        For Each s In tempFiles
            Try
                File.Delete(s)
            Catch
            End Try
        Next s

        'clean objects and collect trash.
        Call System.GC.Collect()
        Call System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Handle the Escape key down event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Escape goes to the abort handler, which only cancels when an operation is running.
        If e.KeyCode = Keys.Escape Then
            Me.menuCommandAbort_Click(Nothing, Nothing)
        End If

    End Sub

#End Region

#Region "Menu Events"

    Private Sub menuHostAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostAdd.Click
        Me.AddHost()
    End Sub

    Private Sub menuHostRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostRemove.Click
        Me.RemoveHost()
    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "設定(S)...".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHostSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostSetup.Click

        ' Host settings can only be edited while no FTP session is open.
        If ftpCom.GetIsConnected() Then Exit Sub

        Dim tmp As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' The UI thread sleeps 300 ms with the wait cursor shown; it does not wait for any result.
        System.Threading.Thread.Sleep(300)

        Dim resultDialog As DialogResult
        ' The dialog edits the host at sessionHostIndex, the one currently selected in the host
        ' combo.
        Dim hsd As New HostEditDialog(Me.sessionHostIndex)

        '-- Display setting window.
        resultDialog = hsd.ShowDialog()
        Me.Cursor = Cursors.WaitCursor
        System.Threading.Thread.Sleep(300)
        ' Only a confirmed dialog that reports changes reloads the host list and resets the local
        ' folder to the host's StartPathL; the cursor saved in tmp is restored either way.
        If resultDialog = Windows.Forms.DialogResult.OK AndAlso hsd.HasChanges() Then

            Me.LoadHostItems()

            Me.currentDirL = SettingsHolder.Current.Hosts(Me.sessionHostIndex).StartPathL
            Me.ListFolder()

            Me.SetButtonState()

        End If

        Me.Cursor = tmp

    End Sub

    Private Sub menuHostCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostCopy.Click

        Dim form As Form = New HostCopyDialog()

        If form.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Dim tmp As Cursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            System.Threading.Thread.Sleep(300)

            ' After the copy dialog, the combo selection becomes the session host and the local
            ' view jumps to that host's StartPathL.
            Me.sessionHostIndex = Me.toolStripComboHost.SelectedIndex
            Me.currentDirL = SettingsHolder.Current.Hosts(Me.sessionHostIndex).StartPathL
            Me.ListFolder()

            Me.SetButtonState()

            Me.Cursor = tmp

        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "接続(C)...".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHostConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostConnect.Click

        If ftpCom.GetIsConnected() Then Exit Sub

        ' Dial-up hosts dial first; if ConnectInit returns False, the connect stops before any FTP
        ' client setting is touched.
        If SettingsHolder.Current.Hosts(Me.sessionHostIndex).ConnectDialup AndAlso Not Me.ConnectInit() Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        System.Threading.Thread.Sleep(300)

        ftpCom.SetHost(SettingsHolder.Current.Hosts(Me.sessionHostIndex).Host)
        ftpCom.SetUserName(SettingsHolder.Current.Hosts(Me.sessionHostIndex).User)
        ' The stored password is decrypted with PasswordKey and the system default encoding each
        ' time a connection is made; the settings hold only the encrypted form.
        ftpCom.SetPassword(DesCipher.DecryptString(SettingsHolder.Current.Hosts(Me.sessionHostIndex).EncryptedPassword, PasswordKey, Encoding.Default))
        ftpCom.SetPort(SettingsHolder.Current.Hosts(Me.sessionHostIndex).PortNumber)
        ftpCom.SetConnectMode(SettingsHolder.Current.Hosts(Me.sessionHostIndex).ConnectMode)
        ftpCom.SetAsciiExtensions(SettingsHolder.Current.Hosts(Me.sessionHostIndex).AsciiExtensions)
        ftpCom.SetKeepAlive(SettingsHolder.Current.Hosts(Me.sessionHostIndex).ConnectionCheckEnabled)
        ' The check interval is stored in seconds and passed on in milliseconds, e.g. 30 becomes
        ' 30000.
        ftpCom.SetKeepAliveInterval(SettingsHolder.Current.Hosts(Me.sessionHostIndex).ConnectionCheckInterval * 1000)

        Dim isConnected As Boolean
        Dim message As String

        ' Only the FTPS edition sets the security mode, FTPS type and data encryption; the
        ' standard edition leaves those client settings untouched.
        Select Case AppInfo.Edition
            Case "<EDITION_FTPS>"
                ftpCom.SetSecurityMode(SettingsHolder.Current.Hosts(Me.sessionHostIndex).SecurityMode)
                ftpCom.SetFtpsType(SettingsHolder.Current.Hosts(Me.sessionHostIndex).FtpsType)
                ftpCom.SetDataSecure(SettingsHolder.Current.Hosts(Me.sessionHostIndex).DataEncryption)
            Case "<EDITION_STANDARD>"
        End Select

        isConnected = ftpCom.Connect()
        ' On failure the cursor is reset and the remote view is left as it was.
        If Not isConnected Then
            message = "サーバに接続できませんでした。"
            MessageBox.Show(message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' The start folder is applied only when one is set; either way currentDirH is then read
        ' back from the server, so it shows where the session actually is.
        If SettingsHolder.Current.Hosts(Me.sessionHostIndex).StartPathH <> String.Empty Then
            ftpCom.ChangeDirectory(SettingsHolder.Current.Hosts(Me.sessionHostIndex).StartPathH)
        End If

        Me.currentDirH = ftpCom.GetWorkingDirectory()
        Me.ListRemoteFolder()
        Me.SetButtonState()
        Me.ConfirmLastLineExistence()

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "切断(D)..."
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHostClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostClose.Click

        ' With isCloseApplication False, only an active dial-up connection triggers a prompt;
        ' declining keeps both connections and just ends the log line.
        If Not Me.ConnectClose(False) Then
            Me.ConfirmLastLineExistence()
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "終了(X)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHostExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHostExit.Click

        ' Me.Close raises FormClosing, which calls ConnectClose(True) again; by then both
        ' connections have been closed here, so its prompts only reappear if a connection still
        ' reports itself open.
        If Not Me.ConnectClose(True) Then
            Me.ConfirmLastLineExistence()
            Exit Sub
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "開く/ダブルクリック(O)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandOpen.Click

        Dim selectedItem As ListViewItem
        Dim lvit As FileEntry

        Me.Cursor = Cursors.WaitCursor

        ' Open acts only on the focused list, and the remote branch also needs a live connection.
        If Me.listViewL.Focused AndAlso 0 < listViewL.SelectedItems.Count Then

            ' The selection is narrowed to the first selected item, so opening several items opens
            ' only the first.
            For Each selectedItem In Me.listViewL.SelectedItems
                If selectedItem Is Me.listViewL.SelectedItems(0) Then
                    selectedItem.Selected = True
                    selectedItem.Focused = True
                Else
                    selectedItem.Selected = False
                    selectedItem.Focused = False
                End If
            Next

            lvit = CType(Me.listViewL.SelectedItems(0).Tag, FileEntry)
            If lvit.IsDirectory Then

                ' The entry name is appended to the current path; if the result does not exist,
                ' ListFolder falls back to the startup folder.
                Me.currentDirL = Me.currentDirL & "\" & lvit.FileName

                Me.ListFolder()
                Me.SetButtonState()

            Else
                Try
                    Dim filePath As String = Me.currentDirL & "\" & lvit.FileName
                    ' A local file is handed to the shell to open with its associated program; any
                    ' failure is ignored without a message.
                    System.Diagnostics.Process.Start(filePath)
                Catch
                End Try
            End If

        ElseIf Me.listViewH.Focused AndAlso 0 < listViewH.SelectedItems.Count AndAlso ftpCom.GetIsConnected() Then

            For Each selectedItem In Me.listViewH.SelectedItems
                If selectedItem Is Me.listViewH.SelectedItems(0) Then
                    selectedItem.Selected = True
                    selectedItem.Focused = True
                Else
                    selectedItem.Selected = False
                    selectedItem.Focused = False
                End If
            Next

            lvit = CType(Me.listViewH.SelectedItems(0).Tag, FileEntry)
            If lvit.IsDirectory Then

                ' The change is relative to the server's working directory, and currentDirH is
                ' re-read from the server instead of being built locally.
                ftpCom.ChangeDirectory(lvit.FileName)
                Me.currentDirH = ftpCom.GetWorkingDirectory()

                Me.ListRemoteFolder()
                Me.SetButtonState()
                Me.ConfirmLastLineExistence()

            Else

                ' isTransfering makes the abort command available while the download runs;
                ' ChangeFormState(True, True) shows the progress bar and status label.
                Me.isTransfering = True
                Me.ChangeFormState(True, True)
                Dim localFilePath As String
                Dim rnt As TransferOutcome
                Dim remoteFilePath As String

                ' Combo index 0, 1 and 2 map to Auto, Ascii and Binary; any other index keeps
                ' Auto.
                Dim tm As AwTransferMode = AwTransferMode.Auto
                Select Case Me.toolStripComboTransferMode.SelectedIndex
                    Case 0 : tm = AwTransferMode.Auto
                    Case 1 : tm = AwTransferMode.Ascii
                    Case 2 : tm = AwTransferMode.Binary
                End Select

                remoteFilePath = Me.currentDirH & "/" & lvit.FileName
                localFilePath = dummyFileDirectorPath & "\" & lvit.FileName
                ' IsInsideFolder rejects a name that resolves outside the scratch folder, for
                ' example one containing ..\, and such an item is reported as a failed transfer
                ' without contacting the server.
                If Me.IsInsideFolder(dummyFileDirectorPath, localFilePath) Then
                    rnt = ftpCom.DownloadFile(remoteFilePath, localFilePath, tm, True)
                Else
                    rnt = TransferOutcome.Failed
                End If
                Me.isTransfering = False

                Me.SetButtonState()
                Me.ChangeFormState(True, False)
                Me.ConfirmLastLineExistence()

                ' Only a successful download is opened; failures and aborts are written to the log
                ' instead.
                Select Case rnt
                    Case TransferOutcome.Success

                        Try
                            System.Diagnostics.Process.Start(localFilePath)
                        Catch
                        End Try

                    Case TransferOutcome.Failed
                        Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)

                    Case TransferOutcome.Aborted
                        Me.textLog.AppendText("転送は中止されました。" & vbCrLf)
                End Select

            End If

        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ひとつ上へ(G)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandUp.Click

        ' Going up on the local side stops at the drive root; on the remote side it is skipped
        ' when currentDirH is exactly /.
        If Me.listViewL.Focused Then

            Dim di As New DirectoryInfo(Me.currentDirL)

            ' Comparing with Root.FullName stops the move at the root, where DirectoryInfo.Parent
            ' would be Nothing.
            If Not di.FullName = di.Root.FullName Then
                Me.currentDirL = di.Parent.FullName
                Me.ListFolder()
                Me.SetButtonState()
            End If

        ElseIf Me.listViewH.Focused AndAlso ftpCom.GetIsConnected() AndAlso Not Me.currentDirH = "/" Then

            Me.Cursor = Cursors.WaitCursor
            ' The view is refreshed from the server's working directory whether or not the parent
            ' change worked; a failure is only logged.
            Dim rnt As Boolean = ftpCom.ChangeToParentDirectory()
            Me.currentDirH = ftpCom.GetWorkingDirectory()
            Me.ListRemoteFolder()
            Me.SetButtonState()
            Me.ConfirmLastLineExistence()

            If Not rnt Then
                Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
            End If

            Me.Cursor = Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "アップロード(U)".
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub menuCommandUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandUpload.Click

        ' errRnt gathers the overall result: Failed is kept once set, Aborted ends the loop at
        ' once and overrides an earlier Failed, and a later success never resets it.
        Dim errRnt As TransferOutcome = TransferOutcome.Success

        If Not ftpCom.GetIsConnected() Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim tm As AwTransferMode = AwTransferMode.Auto
        Select Case Me.toolStripComboTransferMode.SelectedIndex
            Case 0 : tm = AwTransferMode.Auto
            Case 1 : tm = AwTransferMode.Ascii
            Case 2 : tm = AwTransferMode.Binary
        End Select

        '-- Upload.
        For Each selectedItem As ListViewItem In Me.listViewL.SelectedItems

            Dim remoteFilePath As String

            ' DoEvents lets queued input, such as the abort command, run between items.
            Application.DoEvents()

            Dim lvit As FileEntry = CType(selectedItem.Tag, FileEntry)
            Dim localFilePath As String

            ' With no local folder the bare name is used, which resolves against the process
            ' working directory; the remote path likewise falls back to a bare name relative to
            ' the server's current directory.
            If Me.currentDirL = String.Empty Then
                localFilePath = lvit.FileName
            Else
                localFilePath = Me.currentDirL & "\" & lvit.FileName
            End If

            If Me.currentDirH = String.Empty Then
                remoteFilePath = lvit.FileName
            Else
                remoteFilePath = Me.currentDirH & "/" & lvit.FileName
            End If

            ' The flag is set for each item but cleared only after the loop ends, so abort stays
            ' available for the whole multi-item upload.
            Me.isTransfering = True
            Me.ChangeFormState(True, True)

            If lvit.IsDirectory Then
                ' Folders go through UploadDirectory as a whole, with its flags passed as True;
                ' plain files go through UploadFile.
                Dim rnt As TransferOutcome = ftpCom.UploadDirectory(localFilePath, remoteFilePath, tm, True, True)
                If rnt = TransferOutcome.Aborted Then
                    errRnt = TransferOutcome.Aborted
                    Exit For
                End If
                If rnt = TransferOutcome.Failed Then
                    errRnt = TransferOutcome.Failed
                End If
            Else
                Dim rnt As TransferOutcome = ftpCom.UploadFile(localFilePath, remoteFilePath, tm, True)
                If rnt = TransferOutcome.Aborted Then
                    errRnt = TransferOutcome.Aborted
                    Exit For
                End If
                If rnt = TransferOutcome.Failed Then
                    errRnt = TransferOutcome.Failed
                End If
            End If

            ' The remote list is rebuilt after every item, so finished uploads appear while the
            ' rest are still running.
            Me.ListRemoteFolder()

        Next

        ' isAbort is cleared here so the next operation does not start out aborted.
        If Me.isAbort Then
            Me.isAbort = False
        End If

        Me.isTransfering = False

        Me.SetButtonState()
        Me.ChangeFormState(True, False)
        Me.ConfirmLastLineExistence()

        ' One summary line is logged for the whole batch; a run with no failure and no abort logs
        ' nothing here.
        If errRnt = TransferOutcome.Failed Then
            Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
        ElseIf errRnt = TransferOutcome.Aborted Then
            Me.textLog.AppendText("転送は中止されました。" & vbCrLf)
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ダウンロード(D)".
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub menuCommandDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandDownload.Click

        Dim errRnt As TransferOutcome = TransferOutcome.Success

        If Not ftpCom.GetIsConnected() Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim tm As AwTransferMode = AwTransferMode.Auto
        Select Case Me.toolStripComboTransferMode.SelectedIndex
            Case 0 : tm = AwTransferMode.Auto
            Case 1 : tm = AwTransferMode.Ascii
            Case 2 : tm = AwTransferMode.Binary
        End Select

        '-- Download
        For Each selectedItem As ListViewItem In Me.listViewH.SelectedItems

            Dim localFilePath As String

            Application.DoEvents()

            Dim lvit As FileEntry = CType(selectedItem.Tag, FileEntry)
            Dim remoteFilePath As String

            If Me.currentDirH = String.Empty Then
                remoteFilePath = lvit.FileName
            Else
                remoteFilePath = Me.currentDirH & "/" & lvit.FileName
            End If

            If Me.currentDirL = String.Empty Then
                localFilePath = lvit.FileName
            Else
                localFilePath = Me.currentDirL & "\" & lvit.FileName
            End If

            ' Each local target must resolve inside currentDirL; an item whose name would place it
            ' elsewhere is counted as Failed and skipped without downloading, while the other
            ' items go on.
            If Not Me.IsInsideFolder(Me.currentDirL, localFilePath) Then
                errRnt = TransferOutcome.Failed
                Continue For
            End If

            Me.isTransfering = True
            Me.ChangeFormState(True, True)

            If lvit.IsDirectory Then
                ' Folders go through DownloadDirectory as a whole; files through DownloadFile,
                ' both with the mode chosen above.
                Dim rnt As TransferOutcome = ftpCom.DownloadDirectory(remoteFilePath, localFilePath, tm, True, True)
                If rnt = TransferOutcome.Aborted Then
                    errRnt = TransferOutcome.Aborted
                    Exit For
                End If
                If rnt = TransferOutcome.Failed Then
                    errRnt = TransferOutcome.Failed
                End If
            Else
                Dim rnt As TransferOutcome = ftpCom.DownloadFile(remoteFilePath, localFilePath, tm, True)
                If rnt = TransferOutcome.Aborted Then
                    errRnt = TransferOutcome.Aborted
                    Exit For
                End If
                If rnt = TransferOutcome.Failed Then
                    errRnt = TransferOutcome.Failed
                End If
            End If

            ' The local list is refreshed after each item, so finished downloads appear while the
            ' rest are still running.
            Me.ListFolder()

        Next

        If Me.isAbort Then
            Me.isAbort = False
        End If

        Me.isTransfering = False

        Me.SetButtonState()
        Me.ChangeFormState(True, False)
        Me.ConfirmLastLineExistence()

        If errRnt = TransferOutcome.Failed Then
            Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
        ElseIf errRnt = TransferOutcome.Aborted Then
            Me.textLog.AppendText("転送は中止されました。" & vbCrLf)
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "転送中止".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandAbort.Click

        ' Cancelling needs an active connection and a running operation, and a second request
        ' while one is pending is ignored; the loops read isAbort afterwards.
        If ftpCom.GetIsConnected() AndAlso Me.isTransfering AndAlso Not Me.isAbort Then
            Me.isAbort = True
            ftpCom.Cancel()
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "新しいフォルダ(D)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandDirectoryNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandDirectoryNew.Click

        Dim fr As NameDialog
        Dim message As String = "新しいフォルダの名前を入力して下さい..."
        Dim caption As String = "フォルダ作成"
        Dim errMessage As String = "作成できませんでした。同名のファイルが存在する可能性があります"
        fr = New NameDialog(message, caption)

        ' Creation targets whichever list has focus; in the remote branch the name dialog appears
        ' only after the focus and connection tests pass, because AndAlso evaluates ShowDialog
        ' last.
        If listViewL.Focused Then

            If fr.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim newDir As String = Me.currentDirL & "\" & fr.GetFolderName()

                ' A folder and a file cannot share a name, so both kinds are checked before
                ' creating; an existing name shows the error message instead.
                If Not Directory.Exists(newDir) AndAlso Not File.Exists(newDir) Then

                    Me.Cursor = Cursors.WaitCursor

                    Try
                        Directory.CreateDirectory(newDir)
                    Catch
                        MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                    Me.ListFolder()
                    Me.SetButtonState()

                    Me.Cursor = Cursors.Default
                Else
                    MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        ElseIf Me.listViewH.Focused AndAlso ftpCom.GetIsConnected() AndAlso fr.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The name is checked relative to the server's current directory, and any answer other
            ' than NotExisting blocks creation.
            If ftpCom.GetItemType(fr.GetFolderName()) = PathKind.NotExisting Then

                Me.Cursor = Cursors.WaitCursor
                Dim rnt As Boolean = ftpCom.CreateDirectory(fr.GetFolderName())
                Me.ListRemoteFolder()
                Me.SetButtonState()
                Me.ConfirmLastLineExistence()
                If Not rnt Then
                    Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                End If
                Me.Cursor = Cursors.Default

            Else
                MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

        ' A full garbage collection runs at the end of every call, whichever branch was taken.
        Call System.GC.Collect()
        Call System.GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "新しいファイル(F)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandFileNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandFileNew.Click

        Dim fr As NameDialog
        Dim message As String = "新しいファイルの名前を入力して下さい..."
        Dim caption As String = "新しいファイル"
        Dim errMessage As String = "作成できませんでした。同名のファイルが存在する可能性があります"
        fr = New NameDialog(message, caption)

        If listViewL.Focused Then

            If fr.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim newDir As String = Me.currentDirL & "\" & fr.GetFolderName()

                ' The same check as for folders: an existing file or folder with this name is
                ' refused.
                If Not Directory.Exists(newDir) AndAlso Not File.Exists(newDir) Then

                    Me.Cursor = Cursors.WaitCursor

                    Try
                        ' File.Create returns an open stream, which is closed at once, leaving an
                        ' empty file.
                        File.Create(newDir).Close()
                    Catch
                        MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                    Me.ListFolder()
                    Me.SetButtonState()

                    Me.Cursor = Cursors.Default

                Else
                    MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        ElseIf Me.listViewH.Focused AndAlso ftpCom.GetIsConnected() AndAlso fr.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' An empty remote file is made by creating a zero-byte local file with a GUID name in
            ' the scratch folder, uploading it under the chosen name into currentDirH and deleting
            ' the local copy afterwards.
            If ftpCom.GetItemType(fr.GetFolderName()) = PathKind.NotExisting Then
                Me.Cursor = Cursors.WaitCursor
                Dim uid As Guid = System.Guid.NewGuid()
                Dim rnt As TransferOutcome
                Dim localPath As String = dummyFileDirectorPath & "\" & uid.ToString
                File.Create(localPath).Close()
                Call System.GC.Collect()
                Call System.GC.WaitForPendingFinalizers()
                ' Auto transfer mode is used here whatever the toolbar combo shows.
                rnt = ftpCom.UploadFile(localPath, Me.currentDirH & "/" & fr.GetFolderName(), AwTransferMode.Auto, True)
                File.Delete(localPath)
                Me.ListRemoteFolder()
                Me.SetButtonState()
                Me.ConfirmLastLineExistence()
                ' Only Failed is logged here; an Aborted result produces no message.
                If rnt = TransferOutcome.Failed Then
                    Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                End If
                Me.Cursor = Cursors.Default
            Else
                MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

        Call System.GC.Collect()
        Call System.GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "削除(E)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandDelete.Click

        Dim message As String = "本当に削除してよろしいですか？"
        Dim rnt As DialogResult

        ' Deletion asks once for all selected items of the focused list.
        If Me.listViewL.Focused AndAlso 0 < Me.listViewL.SelectedItems.Count Then

            rnt = MessageBox.Show(message, "Notice", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            If rnt = Windows.Forms.DialogResult.Yes Then

                Dim lvit As FileEntry
                Dim filePath As String
                Dim isSuccess As Boolean = True

                Me.Cursor = Cursors.WaitCursor

                For Each selectedItem As ListViewItem In listViewL.SelectedItems

                    Application.DoEvents()

                    lvit = CType(selectedItem.Tag, FileEntry)
                    filePath = Me.currentDirL & "\" & lvit.FileName
                    Try
                        If lvit.IsDirectory Then
                            ' Folders are deleted recursively with their contents; a failure on
                            ' one item marks the run as failed, but the remaining items are still
                            ' tried.
                            Directory.Delete(filePath, True)
                        Else
                            File.Delete(filePath)
                        End If
                    Catch
                        isSuccess = False
                    End Try

                Next

                Me.ListFolder()
                Me.SetButtonState()

                If Not isSuccess Then
                    Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                End If

                Me.Cursor = Cursors.Default

            End If

        ElseIf Me.listViewH.Focused AndAlso 0 < Me.listViewH.SelectedItems.Count AndAlso ftpCom.GetIsConnected() Then

            rnt = MessageBox.Show(message, "Notice", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            If rnt = Windows.Forms.DialogResult.Yes Then

                Dim lvit As FileEntry

                Me.Cursor = Cursors.WaitCursor
                Dim isSuccess As Boolean = True
                Dim rntParts As Boolean

                For Each selectedItem As ListViewItem In Me.listViewH.SelectedItems

                    Application.DoEvents()
                    lvit = CType(selectedItem.Tag, FileEntry)

                    If lvit.IsDirectory Then
                        ' Remote names are passed bare, relative to the server's current
                        ' directory; each failure is remembered and the rest continue.
                        rntParts = ftpCom.DeleteDirectory(lvit.FileName)
                        If Not rntParts Then
                            isSuccess = False
                        End If
                    Else
                        rntParts = ftpCom.DeleteFile(lvit.FileName)
                        If Not rntParts Then
                            isSuccess = False
                        End If
                    End If

                    Me.ListRemoteFolder()

                Next

                Me.SetButtonState()
                Me.ConfirmLastLineExistence()

                If Not isSuccess Then
                    Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                End If

                Me.Cursor = Cursors.Default

            End If

        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "名前変更(N)".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandRename.Click

        Dim fr As NameDialog
        Dim message As String = "新しい名前を入力して下さい..."
        Dim caption As String = "名前の変更"
        Dim errMessage As String = "作成できませんでした。同名のファイルが存在する可能性があります"
        fr = New NameDialog(message, caption)

        If Me.listViewL.Focused AndAlso 0 < Me.listViewL.SelectedItems.Count Then

            Dim selectedItem As ListViewItem
            Dim lvit As FileEntry

            For Each selectedItem In Me.listViewL.SelectedItems

                lvit = CType(selectedItem.Tag, FileEntry)
                ' Each selected item gets its own dialog, prefilled with its current name;
                ' cancelling or keeping the same name skips only that item.
                fr.Clear(lvit.FileName)

                If fr.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso Not lvit.FileName = fr.GetFolderName() Then

                    Dim renewDir As String = Me.currentDirL & "\" & fr.GetFolderName()

                    If Not Directory.Exists(renewDir) AndAlso Not File.Exists(renewDir) Then
                        Me.Cursor = Cursors.WaitCursor

                        Try
                            ' Directory.Move is used for files and folders alike; the target was
                            ' checked beforehand, so an existing name of either kind is refused.
                            Directory.Move(Me.currentDirL & "\" & lvit.FileName, renewDir)
                        Catch
                            MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End Try

                        Me.ListFolder()
                        Me.SetButtonState()

                        Me.Cursor = Cursors.Default

                    Else
                        MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Next

        ElseIf Me.listViewH.Focused AndAlso 0 < Me.listViewH.SelectedItems.Count AndAlso ftpCom.GetIsConnected() Then

            Dim lvit As FileEntry
            Dim rnt As Boolean

            For Each selectedItem As ListViewItem In Me.listViewH.SelectedItems

                lvit = CType(selectedItem.Tag, FileEntry)
                fr.Clear(lvit.FileName)

                If fr.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso Not lvit.FileName = fr.GetFolderName() Then

                    Me.Cursor = Cursors.WaitCursor

                    ' The new name must not already exist on the server; only then are the rename
                    ' and refresh done.
                    If ftpCom.GetItemType(fr.GetFolderName()) = PathKind.NotExisting Then
                        rnt = ftpCom.RenameFile(lvit.FileName, fr.GetFolderName())
                        Me.ListRemoteFolder()
                        Me.SetButtonState()
                        Me.ConfirmLastLineExistence()
                        If Not rnt Then
                            Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                        End If
                    Else
                        MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    Me.Cursor = Cursors.Default

                End If

            Next

        End If

    End Sub

    Private Sub menuCommandPermission_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandPermission.Click

        ' Permissions are a remote-only command and need a live connection.
        If Not ftpCom.GetIsConnected() Then Exit Sub
        Dim form As FilePermissionsDialog

        ' The first selected item supplies the starting permission for the dialog, and the chosen
        ' value is then applied to every selected item.
        If Me.listViewH.Focused AndAlso 0 < Me.listViewH.SelectedItems.Count Then

            Dim fltag As FileEntry = CType(Me.listViewH.SelectedItems(0).Tag, FileEntry)
            ' An empty Permission string is treated as a directory, and this command refuses to
            ' change it.
            If fltag.Permission = String.Empty Then
                Dim message As String = "ディレクトリのパーミッションは変更できません"
                MessageBox.Show(message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            form = New FilePermissionsDialog(fltag.Permission)

            If form.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Me.Cursor = Cursors.WaitCursor

                Dim isSuccess As Boolean = True
                Dim rnt As Boolean

                For Each selectedItem As ListViewItem In Me.listViewH.SelectedItems
                    ' Items are addressed by their displayed text, which ListRemoteFolder sets to
                    ' the file name, and the numeric form of the dialog's choice is sent.
                    rnt = ftpCom.SetFilePermissions(selectedItem.Text, form.NumericPermission())
                    If Not rnt Then
                        isSuccess = False
                    End If
                Next

                Me.ListRemoteFolder()
                Me.SetButtonState()
                Me.ConfirmLastLineExistence()

                If Not isSuccess Then
                    Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
                End If

                Me.Cursor = Cursors.Default

            End If

        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "空き容量(I)...".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandSize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandSize.Click

        Me.Cursor = Cursors.WaitCursor
        Dim fileCount As Integer = 0
        Dim totalBytes As Long = 0
        ' isTransfering plus ChangeFormState(False, True) give the busy layout: progress bar and
        ' status label hidden, count label shown.
        Me.isTransfering = True
        Me.ChangeFormState(False, True)

        If Me.listViewL.Focused AndAlso 0 < Me.listViewL.SelectedItems.Count Then

            For Each selectedItem As ListViewItem In Me.listViewL.SelectedItems
                Application.DoEvents()
                ' The abort flag is checked between items, after DoEvents has let queued input
                ' run; menuCommandAbort_Click only sets it while a connection is open.
                If Me.isAbort Then
                    Exit For
                End If
                Dim lvit As FileEntry = CType(selectedItem.Tag, FileEntry)
                If lvit.IsDirectory Then
                    Dim di As New DirectoryInfo(Me.currentDirL & "\" & lvit.FileName)
                    ' Folders are counted recursively; a plain file adds one to the count and its
                    ' listed length to the total.
                    Dim stats As DirectoryStats = DirectoryScanner.CountDirectory(di, True)
                    fileCount = fileCount + stats.FilesNum
                    totalBytes = totalBytes + stats.TotalFileSize
                Else
                    fileCount = fileCount + 1
                    totalBytes = totalBytes + lvit.FileLength
                End If
            Next

        ElseIf Me.listViewH.Focused AndAlso 0 < Me.listViewH.SelectedItems.Count Then

            If ftpCom.GetIsConnected() Then
                For Each selectedItem As ListViewItem In Me.listViewH.SelectedItems
                    Application.DoEvents()
                    If Me.isAbort Then
                        Exit For
                    End If
                    Dim lvit As FileEntry = CType(selectedItem.Tag, FileEntry)
                    ' Every selected remote entry, file or folder, is sized by the client with
                    ' recursion requested.
                    Dim size As DirectorySize = ftpCom.GetRemoteDirectorySize(Me.currentDirH & "/" & lvit.FileName, True)
                    fileCount = fileCount + size.FileCount
                    totalBytes = totalBytes + size.TotalBytes
                Next
            End If
            Me.ConfirmLastLineExistence()

        End If

        Me.isTransfering = False
        Me.SetButtonState()
        Me.ChangeFormState(False, False)
        Me.Cursor = Cursors.Default

        ' On abort only a log line appears; otherwise a message shows the count with digit
        ' grouping and the size from GetFileSizeString, e.g. 1234 files totalling 5,242,880 bytes
        ' read 1,234 and 5 MB.
        If Me.isAbort Then
            Me.isAbort = False
            Me.textLog.AppendText("転送は中止されました。" & vbCrLf)
        Else
            Dim message As String
            message = "ファイル数：" & fileCount.ToString("#,0") & "  合計サイズ：" & Me.GetFileSizeString(totalBytes) & vbCr
            MessageBox.Show(message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "システム情報(Y)...".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuCommandSystem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCommandSystem.Click

        If Not ftpCom.GetIsConnected() Then Exit Sub

        Dim sysMessage As String = ftpCom.GetSystemType()
        Call Me.ConfirmLastLineExistence()

        ' An empty system type is treated as a failed request.
        If sysMessage = String.Empty Then
            Me.textLog.AppendText("転送エラーが発生しました。" & vbCrLf)
        Else
            Dim message As String = "サーバ情報：" & sysMessage & vbCr
            MessageBox.Show(message)
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ファイルメタ情報を数値で表示する".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuToolPermissionNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolPermissionNumber.Click

        '-- Permission format changed. We need to relist.
        Me.Cursor = Cursors.WaitCursor
        ' The list is rebuilt so the attribute column follows the current check state; when
        ' disconnected, ListRemoteFolder just clears it.
        Me.ListRemoteFolder()
        Me.SetButtonState()
        Me.ConfirmLastLineExistence()
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "カラム幅の自動調整(A).
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuToolColumn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolColumn.Click

        Dim g As Graphics = Me.CreateGraphics
        g.PageUnit = GraphicsUnit.Pixel

        'SetColumn Autoresize
        Dim n As ColumnHeader
        For Each n In Me.listViewL.Columns
            ' Each column is first auto-sized with -2, then widened to at least its measured
            ' header text plus 40 pixels; e.g. a header measuring 48.6 px rounds to 49, so an auto
            ' width under 89 becomes 89.
            n.Width = -2
            Dim sz As SizeF = g.MeasureString(n.Text, Me.listViewL.Font)
            Dim nw As Integer = CInt(sz.Width) + 10 + 30
            If n.Width < nw Then
                n.Width = nw
            End If
        Next
        For Each n In Me.listViewH.Columns
            n.Width = -2
            Dim sz As SizeF = g.MeasureString(n.Text, Me.listViewH.Font)
            Dim nw As Integer = CInt(sz.Width) + 10 + 30
            If n.Width < nw Then
                n.Width = nw
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "最新の情報に更新".
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuToolUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolUpdate.Click

        Me.Cursor = Cursors.WaitCursor
        ' Both sides are relisted; the remote side is only cleared when no session is open.
        Me.ListFolder()
        Me.ListRemoteFolder()
        Me.SetButtonState()
        Me.ConfirmLastLineExistence()
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ログを保存する.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuToolLogSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolLogSave.Click

        Dim logFilePath As String
        Dim fileDesc As FileStream
        Dim errMessage As String

        ' An empty log is not saved and shows a notice instead.
        If Me.textLog.Text = String.Empty Then
            errMessage = "保存するログがありません"
            MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The save dialog starts in the current local folder; an empty return means nothing was
        ' chosen.
        logFilePath = FileDialogs.SaveFile(String.Empty, Me.currentDirL, String.Empty, "Log files(*.txt)|*.txt|All files(*.*)|*.*")
        Me.Update()

        If logFilePath <> String.Empty Then
            Me.Cursor = Cursors.WaitCursor
            ' An existing file is truncated with FileMode.Create inside a Try that reports a
            ' failure; a new file is opened with CreateNew.
            If File.Exists(logFilePath) Then
                Try
                    fileDesc = New FileStream(logFilePath, FileMode.Create, FileAccess.Write)
                Catch
                    errMessage = "ログの保存に失敗しました"
                    MessageBox.Show(errMessage, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End Try
            Else
                fileDesc = New FileStream(logFilePath, FileMode.CreateNew, FileAccess.Write)
            End If
            ' Closing the writer also closes the underlying FileStream, so the Close on fileDesc
            ' after it has no further effect.
            Dim writer As StreamWriter = New StreamWriter(fileDesc)
            writer.Write(Me.textLog.Text)
            writer.Close()
            fileDesc.Close()
            Me.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ログを消去する.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuToolLogClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolLogClear.Click

        Me.textLog.Clear()

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "ヘルプ(H)..."
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHelpReadme_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpReadme.Click

        ' The readme is looked for next to the executable; if it is missing, a notice is shown
        ' instead of trying to open it.
        Dim filePath As String = System.Windows.Forms.Application.StartupPath & "\Readme.html"

        If System.IO.File.Exists(filePath) Then
            Try
                System.Diagnostics.Process.Start(filePath)
            Catch
            End Try
        Else
            Dim message As String = "Readme.html が見つかりません"
            MessageBox.Show(message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "Webサイトで詳しく(W)..."
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHelpWebsite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpWebsite.Click

        Try
            System.Diagnostics.Process.Start("http://ftpclient.example/")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Handle Click event of MenuItem "バージョン情報(A)..."
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHelpAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpAbout.Click

        Dim splash As AboutDialog
        Dim s As String = String.Empty
        s = s & "Version " & AppInfo.Edition
        s = s & vbCr
        s = s & "Asterworld 用のコマンドレット、" & AppInfo.Version
        s = s & vbCr
        s = s & vbCr
        s = s & "DsaPixFTPはMITライセンス下に提供されます。"
        s = s & vbCr
        s = s & "ライセンスの詳細はReadme.htmlをご覧ください。"
        s = s & vbCr
        s = s & AppInfo.Copyright
        splash = New AboutDialog()
        splash.SetTitle(AppInfo.Title)
        splash.SetMode(TlsMode.Explicit)
        splash.SetDescription(s)
        splash.SetLink("http://ftpclient.example/")
        splash.ShowDialog(Me)

    End Sub

#End Region

#Region "toolStrip1 Events"

    Private Sub toolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles toolStrip1.ItemClicked

        ' Toolbar items are told apart by position: 0 settings, 2 connect, 3 disconnect, 6 upload,
        ' 7 download, 9 new folder, 10 new file, 11 delete, 13 refresh. Positions 1, 4, 5, 8 and
        ' 12 do nothing here, so reordering the toolbar changes which command runs.
        Select Case toolStrip1.Items.IndexOf(e.ClickedItem)
            Case 0 : Me.menuHostSetup_Click(Nothing, Nothing)
            Case 1
            Case 2 : Me.menuHostConnect_Click(Nothing, Nothing)
            Case 3 : Me.menuHostClose_Click(Nothing, Nothing)
            Case 4, 5
            Case 6 : Me.menuCommandUpload_Click(Nothing, Nothing)
            Case 7 : Me.menuCommandDownload_Click(Nothing, Nothing)
            Case 8
            Case 9 : Me.menuCommandDirectoryNew_Click(Nothing, Nothing)
            Case 10 : Me.menuCommandFileNew_Click(Nothing, Nothing)
            Case 11 : Me.menuCommandDelete_Click(Nothing, Nothing)
            Case 12
            Case 13 : Me.menuToolUpdate_Click(Nothing, Nothing)
        End Select

    End Sub

    Private Sub toolStripComboHost_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolStripComboHost.SelectedIndexChanged

        '-- Settings Entry Selected Changed.
        Dim tmp As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        System.Threading.Thread.Sleep(300)
        ' Here sessionHostIndex follows the combo, and the local view jumps to that host's
        ' StartPathL; the handler also runs when SelectedIndex is changed in code, as in
        ' Form1_Load, LoadHostItems, AddHost and RemoveHost.
        Me.sessionHostIndex = Me.toolStripComboHost.SelectedIndex
        Me.currentDirL = SettingsHolder.Current.Hosts(Me.sessionHostIndex).StartPathL
        Me.ListFolder()
        Me.SetButtonState()
        Me.Cursor = tmp

    End Sub

    ''' <summary>
    ''' The selected mode is not stored here; each transfer reads the combo when it starts, and
    ''' FormClosing saves it.
    ''' </summary>
    Private Sub toolStripComboTransferMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolStripComboTransferMode.SelectedIndexChanged
        Dim tmp As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        System.Threading.Thread.Sleep(300)
        Me.Cursor = tmp
    End Sub

    Private Sub buttonUpL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonUpL.Click

        ' While the client reports Busy the button is ignored; focusing the list first tells
        ' menuCommandUp_Click which side to act on.
        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub

        Me.listViewL.Focus()
        Me.menuCommandUp_Click(Nothing, Nothing)

    End Sub

    Private Sub buttonUpH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonUpH.Click

        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub

        Me.listViewH.Focus()
        Me.menuCommandUp_Click(Nothing, Nothing)

    End Sub

    Private Sub buttonBrowseL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonBrowseL.Click

        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub

        Dim dirOpen As FolderBrowser = New FolderBrowser()
        ' The folder picker starts at the current local folder; an empty result means nothing was
        ' chosen.
        Dim path As String = dirOpen.SelectFolder(Me.currentDirL, "参照するフォルダを選択してください", "フォルダの参照")

        If Not path = String.Empty Then
            Me.Cursor = Cursors.WaitCursor
            Me.currentDirL = path
            Me.ListFolder()
            Me.SetButtonState()
            Me.Cursor = Cursors.Default
        End If

    End Sub

#End Region

#Region "listViewL/listViewH Events"

    Private Sub listViewL_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewL.DoubleClick
        ' A double-click runs the same handler as the Open menu, but is ignored while the client
        ' is busy.
        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub
        Me.menuCommandOpen_Click(Nothing, Nothing)
    End Sub

    Private Sub listViewH_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewH.DoubleClick
        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub
        Me.menuCommandOpen_Click(Nothing, Nothing)
    End Sub

    Private Sub listViewL_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewL.KeyDown

        ' Delete runs the shared delete handler for the selected items; Ctrl+A selects every item
        ' in this list.
        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub

        Dim item As ListViewItem
        If e.KeyCode = Keys.Delete Then
            Me.menuCommandDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.A AndAlso e.Control Then
            For Each item In Me.listViewL.Items
                item.Selected = True
            Next
        End If

    End Sub

    Private Sub listViewH_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewH.KeyDown

        If ftpCom.GetState() = GuardResult.Busy Then Exit Sub

        Dim item As ListViewItem
        If e.KeyCode = Keys.Delete Then
            Me.menuCommandDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.A AndAlso e.Control Then
            For Each item In Me.listViewH.Items
                item.Selected = True
            Next
        End If

    End Sub

    ''' <summary>
    ''' Handle the ENTER event of the listViewL.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub listViewL_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewL.Enter
        ' Entering a list changes which side the focus-dependent commands apply to, so their
        ' enabled state is recomputed.
        Me.SetButtonState()
    End Sub

    ''' <summary>
    ''' Handle the ENTER event of the listViewH.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub listViewH_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewH.Enter
        Me.SetButtonState()
    End Sub

    ''' <summary>
    ''' Handle selection change of listViewL.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub listViewL_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles listViewL.ItemSelectionChanged
        ' Upload, download, delete and similar commands depend on having a selection, so each
        ' selection change recomputes them.
        Me.SetButtonState()
    End Sub

    ''' <summary>
    ''' Handle selection change of listViewH.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub listViewH_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles listViewH.ItemSelectionChanged
        Me.SetButtonState()
    End Sub

#End Region

#Region "FtpClient Events"

    ''' <summary>
    ''' Display a sent command on the app log area.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ftpCom_CommandSent(ByVal sender As Object, ByVal e As LogEventArgs)
        ' The client's text is appended as it comes, with nothing added between messages.
        Me.textLog.AppendText(e.Message)
    End Sub

    ''' <summary>
    ''' Display a server response on the app log area.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ftpCom_ResponseReceived(ByVal sender As Object, ByVal e As LogEventArgs)
        Me.textLog.AppendText(e.Message)
    End Sub

    ''' <summary>
    ''' Handle progress event that is generated during file transfer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ftpCom_Progress(ByVal sender As Object, ByVal e As FileTransferEventArgs)

        Dim fileSize As Long
        ' GetCompleted is zero-based, so one is added to show the number of the item in progress.
        Dim completedCount As Integer = e.GetCompleted() + 1
        Dim message As String
        Dim totalCount As Integer = e.GetTotal()
        fileSize = e.GetFileSize()

        'Sizes over 2 GB are scaled down to fit the bar's Integer range.
        Dim scale As Long = e.GetTotalBytes() \ Integer.MaxValue + 1
        ' Example: 5,000,000,000 total bytes gives scale 5,000,000,000 \ 2,147,483,647 + 1 = 3 and
        ' a Maximum of 1,666,666,666; any total up to Integer.MaxValue - 1 gives scale 1.
        Me.toolStripProgress1.Maximum = CInt(e.GetTotalBytes() \ scale)

        ' The value is written only when it does not exceed Maximum, since a ProgressBar throws
        ' for a value above its maximum; an overshoot leaves the bar where it was.
        If e.GetTotalTransferred() \ scale <= Me.toolStripProgress1.Maximum Then
            Me.toolStripProgress1.Value = CInt(e.GetTotalTransferred() \ scale)
        End If

        message = String.Empty

        Select Case e.GetOperation()
            Case ProgressPhase.Download
                message = message & "ダウンロード中："
            Case ProgressPhase.Upload
                message = message & "アップロード中："
        End Select

        ' The batch prefix appears only when the batch has more than one item; the counter is
        ' zero-padded to the width of the total, e.g. item 3 of 12 reads 03/12.
        If 1 < e.GetTotal() Then
            Dim digits As Integer = totalCount.ToString().Length
            message = message & e.GetTransferName() & " - " & completedCount.ToString().PadLeft(digits, "0"c) & "/" & totalCount.ToString() & " - "
        End If

        message = message & e.GetFileName() & " - "
        message = message & Me.GetFileSizeString(fileSize)

        Me.toolStripLblStatus.Text = message
        ' Update repaints the strip now instead of waiting for the next paint message.
        Me.StatusStrip1.Update()
    End Sub

    Private Sub ftpCom_StatusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any status change reported by the client recomputes which commands are enabled.
        Me.SetButtonState()
    End Sub

#End Region

#Region "textLog Events"

    Private Sub textLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textLog.KeyDown
        Select Case e.KeyCode
            Case Keys.A
                If e.Control Then
                    Me.textLog.SelectAll()
                End If
        End Select
    End Sub

#End Region

#Region "Host Functions"

    Private Sub AddHost()

        Dim hostArray As DsaFtp.AppHostSettings()
        ' m is the new host count: with three hosts m is 4, the array gets four slots (upper bound
        ' 3), the existing hosts are cloned into slots 0 to 2, and the new host, named with the
        ' default text and the number 4, goes into slot 3.
        Dim m As Integer = SettingsHolder.Current.Hosts.Length + 1
        hostArray = New DsaFtp.AppHostSettings(m - 1) {}
        Dim i As Integer
        Dim j As Integer
        For i = 0 To SettingsHolder.Current.Hosts.Length - 1
            hostArray(i) = SettingsHolder.Current.Hosts(i).Clone()
        Next
        hostArray(m - 1) = New DsaFtp.AppHostSettings()
        hostArray(m - 1).HostName = "未設定" + m.ToString()
        SettingsHolder.Current.Hosts = hostArray
        ' The array is saved and then reloaded through LoadHostSettings, so the combo is rebuilt
        ' from what the store returns.
        SettingsHolder.XmlStore.Save(SettingsHolder.Current)

        '-- Show new host.
        Me.toolStripComboHost.BeginUpdate()
        Call Me.LoadHostSettings()
        Me.toolStripComboHost.Items.Clear()
        For j = 0 To SettingsHolder.Current.Hosts.Length - 1
            Me.toolStripComboHost.Items.Add(SettingsHolder.Current.Hosts(j).HostName)
        Next
        ' Selecting the new entry raises toolStripComboHost_SelectedIndexChanged, which makes it
        ' the session host.
        Me.toolStripComboHost.SelectedIndex = (m - 1)
        Me.toolStripComboHost.EndUpdate()

    End Sub

    Private Sub RemoveHost()

        Dim message As String
        ' A blank combo text changes the confirmation wording; either way only Yes goes on.
        If Me.toolStripComboHost.Text.Trim = String.Empty Then
            message = "ホストは削除されました"
        Else
            message = Me.toolStripComboHost.Text & " を削除してもよろしいですか？"
        End If

        Dim rnt As DialogResult = MessageBox.Show(message, "Notice", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If rnt = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Dim hostArray As DsaFtp.AppHostSettings()
        Dim newIndex, n, i, j As Integer
        ' With more than one host, the session host is dropped: n is the new count and the array's
        ' upper bound is n - 1, so removing index 1 of three hosts copies indexes 0 and 2 into a
        ' two-slot array. Removing the only host replaces it with one default entry, so the list
        ' never ends up empty.
        If 1 < Me.toolStripComboHost.Items.Count Then
            n = SettingsHolder.Current.Hosts.Length - 1
            hostArray = New DsaFtp.AppHostSettings(n - 1) {}
            newIndex = 0
            For i = 0 To SettingsHolder.Current.Hosts.Length - 1
                If i <> Me.sessionHostIndex Then
                    hostArray(newIndex) = SettingsHolder.Current.Hosts(i).Clone()
                    newIndex = (newIndex + 1)
                End If
            Next
        Else
            hostArray = New DsaFtp.AppHostSettings(0) {}
            hostArray(0) = New DsaFtp.AppHostSettings()
            hostArray(0).HostName = "未設定"
        End If

        SettingsHolder.Current.Hosts = hostArray
        SettingsHolder.XmlStore.Save(SettingsHolder.Current)

        '-- Show new host.
        Me.toolStripComboHost.BeginUpdate()
        Call Me.LoadHostSettings()
        Me.toolStripComboHost.Items.Clear()
        For j = 0 To SettingsHolder.Current.Hosts.Length - 1
            Me.toolStripComboHost.Items.Add(SettingsHolder.Current.Hosts(j).HostName)
        Next

        ' The same position stays selected when it still exists, otherwise the one before it, e.g.
        ' removing index 2 of three selects index 1.
        If Me.sessionHostIndex < Me.toolStripComboHost.Items.Count Then
            Me.toolStripComboHost.SelectedIndex = Me.sessionHostIndex
        ElseIf 0 < Me.toolStripComboHost.Items.Count Then
            Me.toolStripComboHost.SelectedIndex = (Me.sessionHostIndex - 1)
        End If
        Me.toolStripComboHost.EndUpdate()

    End Sub

    Private Sub LoadHostSettings()

        ' What the store returns replaces SettingsHolder.Current; a missing result or an empty
        ' host list is replaced with one default host, so Hosts(0) exists afterwards.
        Dim hostSettings As DsaFtp.AppSettings = CType(SettingsHolder.XmlStore.Load(), DsaFtp.AppSettings)

        If Not hostSettings Is Nothing AndAlso Not hostSettings.Hosts Is Nothing AndAlso 0 < hostSettings.Hosts.Length Then
            SettingsHolder.Current = hostSettings
        Else
            SettingsHolder.Current = New DsaFtp.AppSettings()
            SettingsHolder.Current.Hosts = New DsaFtp.AppHostSettings(0) {}
            SettingsHolder.Current.Hosts(0) = New DsaFtp.AppHostSettings()
            SettingsHolder.Current.Hosts(0).HostName = "未設定"
        End If

    End Sub

    Private Sub LoadHostItems()

        Dim selectedHostIndex As Integer = 0
        Me.toolStripComboHost.BeginUpdate()

        ' The previous selection is kept across the rebuild when it still fits the new list;
        ' otherwise the first host is selected.
        If 0 < Me.toolStripComboHost.Items.Count Then
            selectedHostIndex = Me.toolStripComboHost.SelectedIndex
        End If

        Me.toolStripComboHost.Items.Clear()

        Dim i As Integer
        For i = 0 To SettingsHolder.Current.Hosts.Length - 1
            Dim index As Integer = i + 1
            Dim s As String = "未設定" & index.ToString
            s = SettingsHolder.Current.Hosts(i).HostName
            Me.toolStripComboHost.Items.Add(s)
        Next

        If selectedHostIndex < Me.toolStripComboHost.Items.Count Then
            Me.toolStripComboHost.SelectedIndex = selectedHostIndex
        Else
            Me.toolStripComboHost.SelectedIndex = 0
        End If

        Me.toolStripComboHost.EndUpdate()

    End Sub

#End Region

#Region "Form Functions"

    ''' <summary>
    ''' list all files in the current folder on the local.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ListFolder()

        Me.listViewL.BeginUpdate()

        ' A folder that no longer exists, or an empty path, sends the view to the startup folder
        ' before anything is listed.
        If Not System.IO.Directory.Exists(Me.currentDirL) Then
            Me.currentDirL = Application.StartupPath
        End If

        Me.listTextL.Text = Me.currentDirL
        Me.listViewL.Items.Clear()

        If Me.currentDirL = String.Empty Then
            Me.listViewL.EndUpdate()
            Exit Sub
        End If

        Dim folders As String()
        Try
            ' A folder that cannot be read leaves the list empty while listTextL still shows its
            ' path.
            folders = Directory.GetDirectories(Me.currentDirL)
        Catch
            'A folder that cannot be read is shown empty.
            Me.listViewL.EndUpdate()
            Exit Sub
        End Try
        ' Folders are listed first, then files, each group sorted by full path, which inside one
        ' folder amounts to sorting by name.
        Array.Sort(folders)
        Dim files As String()
        Dim di As DirectoryInfo
        Dim entryPath As String
        Dim lvi As ListViewItem
        Dim lvit As FileEntry
        Dim fi As FileInfo

        For Each entryPath In folders

            di = New DirectoryInfo(entryPath)
            lvit = New FileEntry
            lvit.IsDirectory = True
            lvit.FileName = di.Name
            lvit.FileLength = 0
            lvit.FileExtension = String.Empty
            lvit.FileDateTime = di.LastWriteTime

            lvi = New ListViewItem
            lvi.Tag = lvit
            ' Image index 0 marks folders and 1 files, as in ListRemoteFolder; the command
            ' handlers read the FileEntry in Tag, not the displayed text.
            lvi.ImageIndex = 0
            lvi.Text = lvit.FileName
            lvi.SubItems.Add("<DIR>")
            lvi.SubItems.Add(lvit.FileExtension)
            lvi.SubItems.Add(lvit.FileDateTime.ToString("yyyy/MM/dd") + " " + lvit.FileDateTime.ToString("HH:mm:ss"))

            Me.listViewL.Items.Add(lvi)

        Next

        files = Directory.GetFiles(Me.currentDirL)
        Array.Sort(files)

        For Each entryPath In files

            fi = New FileInfo(entryPath)
            lvit = New FileEntry
            lvit.IsDirectory = False
            lvit.FileName = fi.Name
            lvit.FileLength = fi.Length
            ' The extension is shown without its dot; a file without one gets an empty string.
            lvit.FileExtension = fi.Extension.TrimStart("."c)
            lvit.FileDateTime = fi.LastWriteTime

            lvi = New ListViewItem
            lvi.Tag = lvit
            lvi.ImageIndex = 1
            lvi.Text = lvit.FileName
            lvi.SubItems.Add(lvit.FileLength.ToString("#,0"))
            lvi.SubItems.Add(lvit.FileExtension)
            lvi.SubItems.Add(lvit.FileDateTime.ToString("yyyy/MM/dd") + " " + lvit.FileDateTime.ToString("HH:mm:ss"))
            lvi.SubItems.Add("FileSize" & lvit.FileName)
            lvi.SubItems.Add(lvit.FileLength.ToString)
            Me.listViewL.Items.Add(lvi)

        Next

        Me.listViewL.EndUpdate()

    End Sub

    ''' <summary>
    ''' Display the list of files on the current server.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ListRemoteFolder()

        If Not ftpCom.GetIsConnected() Then
            Me.listTextH.Text = Me.currentDirH
            Me.listViewH.Items.Clear()
            Exit Sub
        End If

        ' The listing is fetched before BeginUpdate, so the old items stay on screen while the
        ' server responds.
        Dim ftpItems As FileEntry() = Me.ftpCom.ListDirectory(String.Empty, False, False, True, True)
        Me.listViewH.BeginUpdate()

        '-- Set text box.
        Me.listTextH.Text = Me.currentDirH
        Me.listViewH.Items.Clear()

        Dim fileDateTime As String
        Dim fileExtension As String
        Dim fileType As String
        Dim lvi As ListViewItem
        Dim attributeString As String

        For Each ftpItem As FileEntry In ftpItems
            lvi = New ListViewItem()
            lvi.Tag = ftpItem
            lvi.Text = ftpItem.FileName
            If ftpItem.IsDirectory Then
                lvi.ImageIndex = 0
                fileType = "<DIR>"
            Else
                lvi.ImageIndex = 1
                fileType = ftpItem.FileLength.ToString("#,0")
            End If
            fileExtension = ftpItem.FileExtension
            fileDateTime = ftpItem.FileDateTime.ToString("yyyy/MM/dd") + " " + ftpItem.FileDateTime.ToString("HH:mm:ss")
            attributeString = ftpItem.Permission
            ' The attribute column shows PermissionNumber when the numeric-format menu item is
            ' checked, otherwise Permission.
            If Me.menuToolPermissionNumber.Checked Then
                attributeString = ftpItem.PermissionNumber
            End If

            ' Sub-items follow listViewH's column order: size or <DIR>, extension, date,
            ' attributes and owner.
            lvi.SubItems.AddRange(New String() {fileType, fileExtension, fileDateTime, attributeString, ftpItem.Owner})
            Me.listViewH.Items.Add(lvi)
        Next

        Me.listViewH.EndUpdate()

    End Sub

    ''' <summary>
    ''' Setup state of buttons and menues on some conditions.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetButtonState()

        Dim isServerFocused As Boolean
        Dim isLocalFocused As Boolean = Me.listViewL.Focused
        Dim isReady As Boolean
        Dim hasSelectedH As Boolean
        Dim hasSelectedL As Boolean = False
        If 0 < listViewL.SelectedItems.Count Then hasSelectedL = True
        isServerFocused = Me.listViewH.Focused
        hasSelectedH = False
        If 0 < listViewH.SelectedItems.Count Then hasSelectedH = True
        isReady = True
        ' A Busy client disables most commands while connected; the abort item follows
        ' isTransfering instead.
        If ftpCom.GetState() = GuardResult.Busy Then
            isReady = False
        End If

        If ftpCom.GetIsConnected() Then

            ' While connected, adding, removing, editing, copying and connecting hosts are all
            ' off, so the session host's settings cannot change under the open connection.
            Me.menuHostAdd.Enabled = False
            Me.menuHostRemove.Enabled = False
            Me.menuHostSetup.Enabled = False
            Me.menuHostCopy.Enabled = False
            Me.menuHostConnect.Enabled = False
            Me.menuHostClose.Enabled = isReady
            Me.menuHostExit.Enabled = isReady

            Me.menuCommandOpen.Enabled = (hasSelectedL Or hasSelectedH) And isReady
            Me.menuCommandUp.Enabled = isReady
            Me.menuCommandUpload.Enabled = isLocalFocused And hasSelectedL And isReady
            Me.menuCommandDownload.Enabled = isServerFocused And hasSelectedH And isReady
            Me.menuCommandAbort.Enabled = Me.isTransfering
            Me.menuCommandDirectoryNew.Enabled = isReady
            Me.menuCommandFileNew.Enabled = isReady
            Me.menuCommandDelete.Enabled = (hasSelectedL Or hasSelectedH) And isReady
            Me.menuCommandRename.Enabled = (hasSelectedL Or hasSelectedH) And isReady
            Me.menuCommandPermission.Enabled = isServerFocused And hasSelectedH And isReady
            Me.menuCommandSize.Enabled = (hasSelectedL Or hasSelectedH) And isReady
            Me.menuCommandSystem.Enabled = isReady

            Me.menuToolPermissionNumber.Enabled = isReady
            Me.menuToolColumn.Enabled = isReady
            Me.menuToolUpdate.Enabled = isReady
            Me.menuToolLogClear.Enabled = isReady

            Me.menuHelpReadme.Enabled = isReady
            Me.menuHelpWebsite.Enabled = isReady
            Me.menuHelpAbout.Enabled = isReady

        Else
            Me.menuHostAdd.Enabled = True
            Me.menuHostRemove.Enabled = True
            Me.menuHostSetup.Enabled = True
            Me.menuHostCopy.Enabled = True
            Me.menuHostConnect.Enabled = True
            Me.menuHostClose.Enabled = False
            Me.menuHostExit.Enabled = True

            ' While disconnected, only local operations are offered, and each needs listViewL to
            ' have focus; remote-only commands stay off.
            Me.menuCommandOpen.Enabled = isLocalFocused And hasSelectedL
            Me.menuCommandUp.Enabled = isLocalFocused
            Me.menuCommandUpload.Enabled = False
            Me.menuCommandDownload.Enabled = False
            Me.menuCommandAbort.Enabled = False
            Me.menuCommandDirectoryNew.Enabled = isLocalFocused
            Me.menuCommandFileNew.Enabled = isLocalFocused
            Me.menuCommandDelete.Enabled = isLocalFocused And hasSelectedL
            Me.menuCommandRename.Enabled = isLocalFocused And hasSelectedL
            Me.menuCommandPermission.Enabled = False
            Me.menuCommandSize.Enabled = isLocalFocused And hasSelectedL
            Me.menuCommandSystem.Enabled = False

            Me.menuToolPermissionNumber.Enabled = True
            Me.menuToolColumn.Enabled = True
            Me.menuToolUpdate.Enabled = True
            Me.menuToolLogClear.Enabled = True

            Me.menuHelpReadme.Enabled = True
            Me.menuHelpWebsite.Enabled = True
            Me.menuHelpAbout.Enabled = True

        End If

        '-- Set tool buttons state.
        Me.toolStripBtnHostSetup.Enabled = Me.menuHostSetup.Enabled
        ' Toolbar buttons copy the state of their menu items; the host combo follows the setup
        ' item, so the host cannot be switched while connected.
        Me.toolStripComboHost.Enabled = Me.menuHostSetup.Enabled
        Me.toolStripBtnConnect.Enabled = Me.menuHostConnect.Enabled
        Me.toolStripBtnClose.Enabled = Me.menuHostClose.Enabled
        Me.toolStripComboTransferMode.Enabled = isReady
        Me.toolStripBtnUpload.Enabled = Me.menuCommandUpload.Enabled
        Me.toolStripBtnDownload.Enabled = Me.menuCommandDownload.Enabled
        Me.toolStripBtnDirectoryNew.Enabled = Me.menuCommandDirectoryNew.Enabled
        Me.toolStripBtnFileNew.Enabled = Me.menuCommandFileNew.Enabled
        Me.toolStripBtnDelete.Enabled = Me.menuCommandDelete.Enabled
        Me.toolStripBtnUpdate.Enabled = Me.menuToolUpdate.Enabled

        '-- Set context menus state.
        Me.contextMenuStrip1.Items(0).Enabled = Me.menuCommandOpen.Enabled
        Me.contextMenuStrip1.Items(1).Enabled = Me.menuCommandUp.Enabled
        Me.contextMenuStrip1.Items(2).Enabled = True
        Me.contextMenuStrip1.Items(3).Enabled = Me.menuCommandUpload.Enabled
        Me.contextMenuStrip1.Items(4).Enabled = Me.menuCommandDownload.Enabled
        Me.contextMenuStrip1.Items(5).Enabled = True
        Me.contextMenuStrip1.Items(6).Enabled = Me.menuCommandDirectoryNew.Enabled
        Me.contextMenuStrip1.Items(7).Enabled = Me.menuCommandFileNew.Enabled
        Me.contextMenuStrip1.Items(8).Enabled = Me.menuCommandDelete.Enabled
        Me.contextMenuStrip1.Items(9).Enabled = Me.menuCommandRename.Enabled
        Me.contextMenuStrip1.Items(10).Enabled = Me.menuCommandPermission.Enabled
        Me.contextMenuStrip1.Items(11).Enabled = Me.menuCommandSize.Enabled
        Me.contextMenuStrip1.Items(12).Enabled = True
        Me.contextMenuStrip1.Items(13).Enabled = Me.menuToolUpdate.Enabled

    End Sub

    ''' <summary>
    ''' Change the state of toolbar and progress bar.
    ''' </summary>
    ''' <param name="isTransfer"></param>
    ''' <param name="isActivate"></param>
    ''' <remarks></remarks>
    Private Sub ChangeFormState(ByVal isTransfer As Boolean, ByVal isActivate As Boolean)

        ' Resetting Maximum and Value clears any earlier run before ftpCom_Progress sets a new
        ' range.
        Me.toolStripProgress1.Maximum = 0
        Me.toolStripProgress1.Value = 0
        Me.toolStripLblStatus.Text = String.Empty

        ' isTransfer decides whether the progress bar and status label take part; when it is False
        ' they stay hidden even while active, as during the size count.
        If isTransfer Then
            Me.toolStripProgress1.Visible = isActivate
            Me.toolStripLblStatus.Visible = isActivate
        Else
            Me.toolStripProgress1.Visible = False
            Me.toolStripLblStatus.Visible = False
        End If

        Me.toolStripLabelCount.Visible = isActivate
        Me.StatusStrip1.Update()

    End Sub

    ''' <summary>
    ''' Add return at the last line.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConfirmLastLineExistence()

        ' A single carriage return is added only while connected and only when the log does not
        ' already end with one, so repeated calls do not stack blank lines.
        If ftpCom.GetIsConnected() AndAlso Not Me.textLog.Text.EndsWith(vbCr) Then
            Me.textLog.AppendText(vbCr)
        End If

    End Sub

    ''' <summary>
    ''' Display the amount with an appropriate unit.
    ''' </summary>
    ''' <param name="amount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileSizeString(ByVal amount As Long) As String
        Dim fileSizeString As String

        ' Zero or negative amounts show a dash. Examples: 512 gives 512 B; 1536 gives 1.5, which
        ' the format rounds to 2 KB; 5,242,880 gives 5 MB. The division is done in Single
        ' precision.
        If amount <= 0 Then
            fileSizeString = "-"
        ElseIf amount < 1024 Then
            fileSizeString = amount.ToString("#,0 B")
        ElseIf amount < 1024 * 1024 Then
            fileSizeString = (amount / 1024.0F).ToString("#,0 KB")
        Else
            fileSizeString = (amount / 1024.0F / 1024.0F).ToString("#,0 MB")
        End If

        Return fileSizeString

    End Function

    Private Function IsInsideFolder(ByVal baseDir As String, ByVal entryPath As String) As Boolean
        Try
            ' The base folder is turned into a full path with exactly one trailing separator, so
            ' C:\Temp does not count as containing C:\Temp2\a; an empty base means the process
            ' working directory.
            Dim basePath As String = Path.GetFullPath(If(baseDir = String.Empty, ".", baseDir)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            ' GetFullPath resolves .. segments, so C:\Temp\..\x.txt becomes C:\x.txt and fails the
            ' prefix test; the comparison ignores case, and any exception from an unusable path
            ' gives False.
            Dim fullPath As String = Path.GetFullPath(entryPath)
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    Private Function ConnectInit() As Boolean

        ' An existing dial-up connection is reused as is; only when none is up does the host need
        ' an entry name to dial.
        If Not connectHandler.GetIsConnected() Then

            Dim bRet As Boolean

            If SettingsHolder.Current.Hosts(Me.sessionHostIndex).EntryName = String.Empty Then
                Dim Message As String = "ダイアルアップ エントリ名が設定されていません。"
                MessageBox.Show(Message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' Dialling gets the form's window handle and the host's entry name; a failed dial
            ' shows a notice and returns False, which stops the FTP connect.
            bRet = connectHandler.DialInternet(Me.Handle, SettingsHolder.Current.Hosts(Me.sessionHostIndex).EntryName)
            If Not bRet Then
                Dim Message As String = "接続出来ませんでした。"
                MessageBox.Show(Message, "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

        End If

        Return True

    End Function

    Private Function ConnectClose(ByVal isCloseApplication As Boolean) As Boolean

        '-- I want to avoid unexpected close.
        If connectHandler.GetIsConnected() Then

            Dim RetMessage As DialogResult
            Dim Message As String = "プロセスを終了します。よろしくお願いします。"
            ' An open dial-up connection always prompts, whether disconnecting or closing; without
            ' one, the prompt appears only when the application is closing with an FTP session
            ' still open. Answering No returns False and leaves everything connected.
            RetMessage = MessageBox.Show(Message, "Notice", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            If RetMessage = Windows.Forms.DialogResult.No Then
                Return False
            End If

        ElseIf isCloseApplication AndAlso ftpCom.GetIsConnected() Then

            Dim Message As String = "サーバが接続中ですが、プロセスを終了します。よろしくお願いします。"
            Dim RetMessage As DialogResult = MessageBox.Show(Message, "Notice", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            If RetMessage = Windows.Forms.DialogResult.No Then
                Return False
            End If

        End If

        Me.Cursor = Cursors.WaitCursor

        ' Teardown order: the FTP session is closed, currentDirH is cleared and the remote view
        ' emptied, the buttons are recomputed, and only then is the dial-up line hung up; True is
        ' returned whenever this point is reached.
        If ftpCom.GetIsConnected() Then
            ftpCom.Disconnect()
        End If
        Me.currentDirH = String.Empty
        Me.ListRemoteFolder()
        Me.SetButtonState()

        If connectHandler.GetIsConnected() Then
            connectHandler.Disconnect()
        End If

        Me.Cursor = Cursors.Default

        Return True

    End Function

#End Region

End Class
