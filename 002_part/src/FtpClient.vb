#Region " Imports "

Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Runtime.CompilerServices
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports Telsano.Ftp

#End Region

#Region " FtpClient "

''' <summary>
''' Runs an FTP session over one control connection and opens a separate socket for each listing or
''' transfer. Every public operation sets the status to Busy, calls a private CMD_ helper and then
''' sets Normal again. The helpers share strmPI, blnCanIssue and StopTransfer. Command and reply
''' texts come from StringResources.aaf, and a reply is judged only by its leading prefix. Waiting
''' loops pump messages with Application.DoEvents, so event handlers, including one that calls
''' Cancel, can run on the calling thread while an operation is still in progress.
''' </summary>
Public NotInheritable Class FtpClient

#Region " Eigenschaften "

    'Ereignis-Delegaten
    Private m_commandSent As LogHandler
    ''' <summary>
    ''' The four handler fields hold combined delegates. They are changed only through the
    ''' synchronized Add/Remove methods. Each raiser first copies the field to a local and then
    ''' checks it for Nothing, so a handler removed at the same moment cannot cause a null call.
    ''' </summary>
    Private m_responseReceived As LogHandler
    Private m_statusChanged As EventHandler
    Private m_progress As ProgressHandler

    'Privater Member
    Private Host As String = String.Empty          'Hostname des FTP-Servers
    Private User As String = String.Empty          'Benutzername
    Private Pass As String = String.Empty          'Passwort
    Private Port As Integer = 21                   'Port
    Private ConnectMode As AwConnectMode = AwConnectMode.Passive 'Verbindungsmodus
    ''' <summary>
    ''' In milliseconds. It is copied into the send and receive timeouts of every TcpClient when
    ''' that client is created. In active mode it also bounds the wait for the server to connect
    ''' back.
    ''' </summary>
    Private MsgTimeOut As Integer = 5000           'Zeit nach der ein Kommando abbricht
    Private tcpFTP As TcpClient                    'TCP-Verbindung zum FTP-Server
    Private strmPI As Stream                       'Piping-stream
    ''' <summary>
    ''' BufferLength_PI sizes the control socket buffers and the CMD_Reply read buffer.
    ''' BufferLength_DT sizes the data socket buffers and each transfer chunk, so a file of
    ''' 1,048,576 bytes is moved in 11 reads that carry data (10 full chunks of 102,400 bytes plus
    ''' 4,576 bytes) and a final read that returns 0.
    ''' </summary>
    Private BufferLength_PI As Integer = 10240     'Empfangspuffer
    Private BufferLength_DT As Integer = 102400    'Puffer für den Datentransfer
    ''' <summary>
    ''' Used both to turn commands into bytes in CMD_Send and to turn reply and listing bytes back
    ''' into text, so both directions use the same code page.
    ''' </summary>
    Private FtpEncoding As Encoding = Encoding.Default   'Encoding
    ''' <summary>
    ''' Checked by IsAscii_Extension when the Auto transfer mode has to choose ASCII or binary.
    ''' Nothing means no extension ever selects ASCII.
    ''' </summary>
    Private ASCIITypes() As String                 'Dateiendungen für ASCII-Übertragung
    Private blnConnected As Boolean                'Status, ob mit Server verbunden
    Private m_keepAliveEnabled As Boolean = True   'KeepAlive Status
    Private m_keepAliveInterval As Integer = 10000 'KeepAliveInterval
    ''' <summary>
    ''' Written by the KeepAliveWork thread and read and cleared by CMD_Send. The keep-alive
    ''' exchange therefore runs on the thread that sends the next real command, not on the timer
    ''' thread.
    ''' </summary>
    Private KeepAliveDue As Boolean                'KeepAlive-Kommando fällig
    ''' <summary>
    ''' CMD_Send sets this to False before writing and waits while it is False. CMD_Reply sets it
    ''' back to True unless the reply carries the preliminary prefix, so a transfer command keeps it
    ''' False until its closing reply has been read.
    ''' </summary>
    Private blnCanIssue As Boolean = True          'Kommando darf gesendet werden
    ''' <summary>
    ''' Polled by the transfer, listing-size and folder loops between chunks and items. The public
    ''' transfer methods reset it after they finish, so one cancellation does not abort the next
    ''' operation.
    ''' </summary>
    Private StopTransfer As Boolean                'Datentransfer abbrechen
    ''' <summary>
    ''' KeepAliveWork arms a keep-alive only while this is Normal. Keep-alive is therefore held back
    ''' for as long as a public operation is running.
    ''' </summary>
    Private m_Status As GuardResult = GuardResult.Normal 'Status
    Private AwThread As Thread                     'Thread für KeepAlive
    ''' <summary>
    ''' Controls both loops of KeepAliveWork. Disconnect and Abort clear it, and the thread then
    ''' ends after its current 100 ms sleep.
    ''' </summary>
    Private KeepAliveRunning As Boolean            'KeepAlive-Thread läuft
    Private m_securityMode As AwSecurityMode = AwSecurityMode.None
    Private m_ftpsType As AwFtpsType = AwFtpsType.Explicit
    ''' <summary>
    ''' Read on every transfer by CMD_Data, which picks the protection command to send, and by
    ''' dataStream, which decides whether to wrap the data socket. The two stay consistent because
    ''' both read this same flag.
    ''' </summary>
    Private sslDataChannel As Boolean              'Datenkanal verschlüsseln

    Public Function GetHost() As String
        Return Host
    End Function

    Public Sub SetHost(ByVal Value As String)
        Host = Value
    End Sub

    Public Function GetUserName() As String
        Return User
    End Function

    Public Sub SetUserName(ByVal Value As String)
        User = Value
    End Sub

    Public Function GetPassword() As String
        Return Pass
    End Function

    Public Sub SetPassword(ByVal Value As String)
        Pass = Value
    End Sub

    Public Function GetPort() As Integer
        Return Port
    End Function

    Public Sub SetPort(ByVal Value As Integer)
        ' Used by CMD_Connect for every FTPS type, including Implicit. No port is chosen
        ' automatically when the security settings change.
        Port = Value
    End Sub

    Public Function GetConnectMode() As AwConnectMode
        Return ConnectMode
    End Function

    Public Sub SetConnectMode(ByVal Value As AwConnectMode)
        ConnectMode = Value
    End Sub

    Public Function GetTimeout() As Integer
        Return MsgTimeOut
    End Function

    Public Sub SetTimeout(ByVal Value As Integer)
        ' Only affects sockets created afterwards, because the value is copied into each TcpClient
        ' when it is built. An open control connection keeps its old timeouts until Connect runs
        ' again.
        MsgTimeOut = Value
    End Sub

    'KeepAlive
    Public Function GetKeepAlive() As Boolean
        Return m_keepAliveEnabled
    End Function

    Public Sub SetKeepAlive(ByVal Value As Boolean)
        m_keepAliveEnabled = Value
    End Sub

    'KeepAliveInterval
    Public Function GetKeepAliveInterval() As Integer
        Return m_keepAliveInterval
    End Function

    Public Sub SetKeepAliveInterval(ByVal Value As Integer)
        ' KeepAliveWork reads this on every 100 ms step, so a new interval also shortens or
        ' lengthens a wait that is already running.
        m_keepAliveInterval = Value
    End Sub

    'Status, ob mit Server verbunden
    Public Function GetIsConnected() As Boolean
        ' Changes only inside CMD_Connect after a successful login, and inside CMD_Disconnect and
        ' Abort_Connection. A control stream that breaks without those calls is not reflected
        ' here.
        Return blnConnected
    End Function

    Public Function GetAsciiExtensions() As String()
        Return ASCIITypes
    End Function

    Public Sub SetAsciiExtensions(ByVal Value() As String)
        ASCIITypes = Value
    End Sub

    'Status
    Public Function GetState() As GuardResult
        Return m_Status
    End Function

    Public Function GetSecurityMode() As AwSecurityMode
        Return m_securityMode
    End Function

    Public Sub SetSecurityMode(ByVal Value As AwSecurityMode)
        ' Read by CMD_Connect, StartTLS, CMD_Data and dataStream. A change applies to the next
        ' connection, and to the data-channel handling of the next transfer.
        m_securityMode = Value
    End Sub

    Public Function GetFtpsType() As AwFtpsType
        Return m_ftpsType
    End Function

    Public Sub SetFtpsType(ByVal Value As AwFtpsType)
        ' Chooses in CMD_Connect whether TLS starts before the greeting (Implicit) or after an
        ' upgrade command (None/Explicit).
        m_ftpsType = Value
    End Sub

    Public Function GetDataSecure() As Boolean
        Return sslDataChannel
    End Function

    Public Sub SetDataSecure(ByVal Value As Boolean)
        ' With a security mode set, True makes each transfer send the protect-data command and
        ' wrap the data socket in TLS. False sends the other protection command and uses the plain
        ' socket.
        sslDataChannel = Value
    End Sub

#End Region

#Region " Methoden "

    '// -- PUBLIC METHODS

    Public Function Connect() As Boolean
        ' The status is set back to Normal before the keep-alive thread starts, so the idle timer
        ' only starts counting after the login. Each successful Connect starts a new background
        ' thread and overwrites AwThread.
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_Connect()
        SetStatus(GuardResult.Normal)
        If blnReturn Then
            AwThread = New Thread(AddressOf KeepAliveWork)
            AwThread.IsBackground = True
            KeepAliveRunning = True
            AwThread.Start()
        End If
        Return blnReturn
    End Function

    Public Function Disconnect() As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_Disconnect()
        SetStatus(GuardResult.Normal)
        ' Only clears the flag; the thread ends on its own within about 100 ms. The command to
        ' leave the server has already been sent by CMD_Disconnect at this point.
        If Not AwThread Is Nothing Then
            KeepAliveRunning = False
        End If
        Return blnReturn
    End Function

    Public Sub Abort()
        SetStatus(GuardResult.Busy)
        ' Closes the sockets without sending anything to the server, unlike Disconnect. Use it
        ' when the control connection cannot be trusted to answer.
        Abort_Connection()
        SetStatus(GuardResult.Normal)
        If Not AwThread Is Nothing Then
            KeepAliveRunning = False
        End If
    End Sub

    Public Function GetWorkingDirectory() As String
        SetStatus(GuardResult.Busy)
        ' Returns an empty string if the command fails or the reply does not contain text matching
        ' the directory pattern.
        Dim strReturn As String = CMD_Working_Directory()
        SetStatus(GuardResult.Normal)
        Return strReturn
    End Function

    Public Function ChangeDirectory(ByVal RemoteDir As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_ChangeWorkingDirectory(RemoteDir)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function ChangeToParentDirectory() As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_ChangeToParentDirectory()
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function CreateDirectory(ByVal DirName As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_CreateDirectory(DirName)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function DeleteFile(ByVal FileName As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_DeleteFile(FileName)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function DeleteDirectory(ByVal DirName As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_DeleteDirectory(DirName)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function RenameFile(ByVal CurrentName As String, ByVal NewName As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_Rename(CurrentName, NewName)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function SetTransferType(ByVal DataType As FtpSession) As Boolean
        SetStatus(GuardResult.Busy)
        Dim blnReturn As Boolean = CMD_Type(DataType)
        SetStatus(GuardResult.Normal)
        Return blnReturn
    End Function

    Public Function GetListing(ByVal DirName As String) As String
        SetStatus(GuardResult.Busy)
        Dim strReturn As String = CMD_Listing(DirName)
        SetStatus(GuardResult.Normal)
        Return strReturn
    End Function

    Public Function UploadBytes(ByVal Data() As Byte, ByVal fileName As String, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean) As TransferOutcome
        Dim intReturn As TransferOutcome = TransferOutcome.Failed

        SetStatus(GuardResult.Busy)
        ' Refuses to overwrite a remote directory. The check lists the remote path, so it costs
        ' one extra data connection before the upload.
        If CMD_ItemType(fileName) = PathKind.Directory Then
            SetStatus(GuardResult.Normal)
            Return TransferOutcome.Failed
        End If

        ' Takes the text after the last slash as the display name, so "a/b/c.txt" gives "c.txt". A
        ' name without a slash is used unchanged.
        Dim strAr() As String = fileName.Split("/"c)
        Dim strFile As String = strAr(strAr.Length - 1)

        Try
            Using strmData As New MemoryStream(Data)
                ' A single item: actNum 0, numOfItems 1, and the file size used as both the
                ' per-file and the overall total. Progress events therefore show one item whose
                ' byte counts match.
                intReturn = CMD_Upload(strmData, strFile, String.Empty, fileName, strFile, 0, 1, Data.Length, Data.Length, 0, TransferMode, reportProgress)
                strmData.Close()
            End Using
        Catch
        End Try

        ' Reset even after a failure or a cancellation, so a Cancel issued during this upload
        ' cannot abort the next transfer.
        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return intReturn
    End Function

    Public Function UploadFile(ByVal fileName As String, ByVal remoteFile As String, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean) As TransferOutcome
        Dim intReturn As TransferOutcome = TransferOutcome.Failed

        SetStatus(GuardResult.Busy)
        ' The empty Catch means a missing or unreadable local file shows up only as Failed, the
        ' value set before the Try.
        If CMD_ItemType(remoteFile) = PathKind.Directory Then
            SetStatus(GuardResult.Normal)
            Return TransferOutcome.Failed
        End If

        Dim fi As New FileInfo(fileName)
        Try
            Using strmData As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                intReturn = CMD_Upload(strmData, fi.Name, fileName, remoteFile, fi.Name, 0, 1, fi.Length, fi.Length, 0, TransferMode, reportProgress)
                strmData.Close()
            End Using
        Catch
        End Try

        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return intReturn
    End Function

    Public Function UploadDirectory(ByVal folderName As String, ByVal remoteFolder As String, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean, ByVal includingSubDirectories As Boolean) As TransferOutcome
        SetStatus(GuardResult.Busy)
        ' The remote target must be a directory or not exist yet; Upload_Folder creates it in the
        ' second case. The local tree is scanned first so progress events can report overall
        ' totals.
        If CMD_ItemType(remoteFolder) = PathKind.File Then
            SetStatus(GuardResult.Normal)
            Return TransferOutcome.Failed
        End If

        Dim intActnum As Integer
        Dim di As New DirectoryInfo(folderName)
        Dim diStat As DirectorySize = LocalFolder_Status(di, includingSubDirectories)
        intActnum = 0
        Dim Response As TransferOutcome
        Dim Bytes As Long = 0

        ' actNum and Bytes are passed ByRef starting at zero. The recursive Upload_Folder advances
        ' them across all subfolders, so the last progress event approaches diStat.FileCount and
        ' diStat.TotalBytes.
        Response = Upload_Folder(di.Name, folderName, remoteFolder, intActnum, diStat.FileCount, diStat.TotalBytes, Bytes, TransferMode, reportProgress, includingSubDirectories)

        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return Response
    End Function

    Public Function DownloadBytes(ByVal RemoteFile As String, ByRef Bytes() As Byte, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean) As TransferOutcome
        Dim intReturn As TransferOutcome = TransferOutcome.Failed

        SetStatus(GuardResult.Busy)
        Dim strAr() As String = RemoteFile.Split("/"c)
        Dim strFile As String = strAr(strAr.Length - 1)

        Try
            Using msData As New MemoryStream
                If reportProgress Then
                    ' The file size is not known in advance, so with progress enabled it is taken
                    ' from a listing of the file path. That costs one extra data connection.
                    ' Without progress both totals are 0.
                    Dim itm As DirectorySize = CMD_Folder_Status(RemoteFile, False)
                    intReturn = CMD_Download(msData, strFile, RemoteFile, String.Empty, strFile, 0, 1, itm.TotalBytes, itm.TotalBytes, 0, TransferMode, True)
                Else
                    intReturn = CMD_Download(msData, strFile, RemoteFile, String.Empty, strFile, 0, 1, 0, 0, 0, TransferMode, False)
                End If
                ' Whatever arrived is returned, even when the outcome is Failed or Aborted. Only
                ' an exception sets Bytes to Nothing.
                Bytes = msData.ToArray
                msData.Close()
            End Using
        Catch
            Bytes = Nothing
        End Try

        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return intReturn
    End Function

    Public Function DownloadFile(ByVal RemoteFile As String, ByVal LocalFile As String, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean) As TransferOutcome
        Dim intReturn As TransferOutcome = TransferOutcome.Failed

        SetStatus(GuardResult.Busy)
        ' Fails if the local target is an existing directory. An existing file is truncated by
        ' FileMode.Create.
        If Directory.Exists(LocalFile) Then
            SetStatus(GuardResult.Normal)
            Return TransferOutcome.Failed
        End If

        Dim strAr() As String = RemoteFile.Split("/"c)
        Dim strFile As String = strAr(strAr.Length - 1)
        ' Missing parent directories of the local file are created first. A bare file name has an
        ' empty parent, so the current directory is used.
        Dim strPath As String = Path.GetDirectoryName(LocalFile)
        If Not String.IsNullOrEmpty(strPath) AndAlso Not Directory.Exists(strPath) Then
            Directory.CreateDirectory(strPath)
        End If

        Try
            ' The local file is created before the data connection is attempted, so a failed
            ' download still leaves an empty or partial file.
            Using fo As New FileStream(LocalFile, FileMode.Create, FileAccess.Write)
                If reportProgress Then
                    Dim itm As DirectorySize = CMD_Folder_Status(RemoteFile, False)
                    intReturn = CMD_Download(fo, strFile, RemoteFile, LocalFile, strFile, 0, 1, itm.TotalBytes, itm.TotalBytes, 0, TransferMode, True)
                Else
                    intReturn = CMD_Download(fo, strFile, RemoteFile, LocalFile, strFile, 0, 1, 0, 0, 0, TransferMode, False)
                End If
                fo.Close()
            End Using
        Catch
        End Try

        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return intReturn
    End Function

    Public Function DownloadDirectory(ByVal RemoteFolder As String, ByVal LocalFolder As String, ByVal TransferMode As AwTransferMode, ByVal reportProgress As Boolean, ByVal IncludingSubDirectories As Boolean) As TransferOutcome
        SetStatus(GuardResult.Busy)
        ' Fails if the local target is an existing file. A missing local folder is created by
        ' Download_Folder.
        If File.Exists(LocalFolder) Then
            SetStatus(GuardResult.Normal)
            Return TransferOutcome.Failed
        End If

        Dim intActnum As Integer
        Dim strFile As String
        ' The remote totals are collected first; with subdirectories this lists every folder once
        ' before any data is moved.
        Dim itmFolder As DirectorySize = CMD_Folder_Status(RemoteFolder, IncludingSubDirectories)
        Dim itmReturn As TransferOutcome
        Dim lngActbytes As Long
        Dim strAr() As String = RemoteFolder.Split("/"c)
        strFile = strAr(strAr.Length - 1)

        intActnum = 0
        lngActbytes = 0
        ' The last segment of the remote path, after the final slash, becomes the display folder
        ' name in every progress event for the whole tree.
        itmReturn = Download_Folder(strFile, RemoteFolder, LocalFolder, intActnum, itmFolder.FileCount, itmFolder.TotalBytes, lngActbytes, TransferMode, reportProgress, IncludingSubDirectories)

        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return itmReturn
    End Function

    Public Sub Cancel()
        ' Only sets the flag and returns. The running loop notices it at its next check, which
        ' happens between chunks because those loops pump messages, so this can be called from a
        ' UI handler during a transfer.
        StopTransfer = True
    End Sub

    Public Function GetFilePermissions(ByVal itmInQuestion As String, ByVal numeric As Boolean) As String
        SetStatus(GuardResult.Busy)
        ' Returns an empty string when the path cannot be listed or no matching entry is found.
        Dim strReturn As String = CMD_FilePermissions(itmInQuestion, numeric)
        SetStatus(GuardResult.Normal)
        Return strReturn
    End Function

    Public Function SetFilePermissions(ByVal remotePath As String, ByVal permissions As String) As Boolean
        SetStatus(GuardResult.Busy)
        Dim strResponse As String
        ' The permissions and the path are joined with the same separator CMD_Data places between
        ' a command and its argument. Success requires both a working send and a reply with the
        ' success prefix.
        Dim blnResponse As Boolean = CMD_Send(StringResources.aaf(322692984) & permissions & StringResources.aaf(322693014) & remotePath, True)
        strResponse = CMD_Reply()
        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            blnResponse = False
        End If
        SetStatus(GuardResult.Normal)
        Return blnResponse
    End Function

    Public Function ListDirectory(ByVal itmInQuestion As String, ByVal includeCurrent As Boolean, ByVal includeParent As Boolean, ByVal includeFolders As Boolean, ByVal includeFiles As Boolean) As FileEntry()
        SetStatus(GuardResult.Busy)
        ' StopTransfer is reset here too, because the listing parse never checks it; the reset
        ' only clears a stale request.
        Dim itmReturn() As FileEntry = CMD_ListDirectory(itmInQuestion, includeCurrent, includeParent, includeFolders, includeFiles)
        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return itmReturn
    End Function

    Public Function GetRemoteDirectorySize(ByVal itmFolder As String, ByVal IncludingSubFolders As Boolean) As DirectorySize
        SetStatus(GuardResult.Busy)
        ' Can end early with partial counts if Cancel is called while the recursion runs;
        ' StopTransfer is then reset for the next operation.
        Dim itmReturn As DirectorySize = CMD_Folder_Status(itmFolder, IncludingSubFolders)
        StopTransfer = False
        SetStatus(GuardResult.Normal)
        Return itmReturn
    End Function

    Public Function GetItemType(ByVal itmInQuestion As String) As PathKind
        SetStatus(GuardResult.Busy)
        ' NotExisting is also returned when the listing fails or cannot be parsed, because
        ' CMD_ItemType cannot tell those cases apart.
        Dim itmReturn As PathKind = CMD_ItemType(itmInQuestion)
        SetStatus(GuardResult.Normal)
        Return itmReturn
    End Function

    Public Function GetSystemType() As String
        SetStatus(GuardResult.Busy)
        ' Returns only the second word of the reply, or an empty string on failure.
        Dim strReturn As String = CMD_System()
        SetStatus(GuardResult.Normal)
        Return strReturn
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddCommandSent(ByVal handler As LogHandler)
        ' Synchronized locks on the instance, so concurrent Add and Remove calls cannot lose a
        ' handler. Removing a handler that was never added leaves the list as it is, and removing
        ' the last one sets the field to Nothing.
        m_commandSent = CType([Delegate].Combine(m_commandSent, handler), LogHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveCommandSent(ByVal handler As LogHandler)
        m_commandSent = CType([Delegate].Remove(m_commandSent, handler), LogHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddResponseReceived(ByVal handler As LogHandler)
        m_responseReceived = CType([Delegate].Combine(m_responseReceived, handler), LogHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveResponseReceived(ByVal handler As LogHandler)
        m_responseReceived = CType([Delegate].Remove(m_responseReceived, handler), LogHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddStatusChanged(ByVal handler As EventHandler)
        m_statusChanged = CType([Delegate].Combine(m_statusChanged, handler), EventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveStatusChanged(ByVal handler As EventHandler)
        m_statusChanged = CType([Delegate].Remove(m_statusChanged, handler), EventHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub AddProgress(ByVal handler As ProgressHandler)
        m_progress = CType([Delegate].Combine(m_progress, handler), ProgressHandler)
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub RemoveProgress(ByVal handler As ProgressHandler)
        m_progress = CType([Delegate].Remove(m_progress, handler), ProgressHandler)
    End Sub

#End Region

#Region " FTP_CMD "

    '// -- PRIVATE METHODS

    Private Function CMD_Connect() As Boolean
        ' An empty host fails at once without touching the current socket. Otherwise any earlier
        ' TcpClient is closed and replaced, so a reconnect always starts from a fresh socket.
        If Host = String.Empty Then Return False

        Dim strResponse As String
        Dim blnResponse As Boolean = False

        ' Clears any lock left by an unfinished exchange on the old connection, so the login
        ' commands below do not wait forever.
        blnCanIssue = True

        'A connection still open from before is closed, not left behind.
        If Me.tcpFTP IsNot Nothing Then Me.tcpFTP.Close()
        Me.tcpFTP = New TcpClient
        ' Timeouts are fixed here from MsgTimeOut, and the buffer sizes come from BufferLength_PI.
        Me.tcpFTP.SendTimeout = MsgTimeOut
        Me.tcpFTP.ReceiveTimeout = MsgTimeOut
        Me.tcpFTP.SendBufferSize = BufferLength_PI
        Me.tcpFTP.ReceiveBufferSize = BufferLength_PI

        Select Case m_ftpsType
            Case AwFtpsType.None, AwFtpsType.Explicit
                Try
                    Me.tcpFTP.Connect(Host, Port)
                    Me.strmPI = Me.tcpFTP.GetStream
                    ' Plain and explicit modes first read the server greeting unencrypted. Any
                    ' reply without the success prefix, or any connect error, disconnects and
                    ' returns False.
                    strResponse = Me.CMD_Reply()

                    If Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If
                Catch
                    CMD_Disconnect()
                    Return False
                End Try

                ' Only Explicit mode with a security mode sends an upgrade request, and the
                ' command text depends on SSL or TLS. Failure of the send or of the reply ends the
                ' attempt before the handshake.
                If m_securityMode <> AwSecurityMode.None AndAlso m_ftpsType = AwFtpsType.Explicit Then
                    Select Case m_securityMode
                        Case AwSecurityMode.SSL
                            blnResponse = Me.CMD_Send(StringResources.aaf(322693030), True)
                        Case AwSecurityMode.TLS
                            blnResponse = Me.CMD_Send(StringResources.aaf(322693033), True)
                    End Select
                    strResponse = Me.CMD_Reply()
                    If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If
                End If

                ' With security mode None, StartTLS returns the plain network stream, so this line
                ' is harmless for unencrypted sessions. If the handshake fails it returns Nothing,
                ' the next CMD_Send then returns False, and the login below fails.
                Me.strmPI = Me.StartTLS(Me.tcpFTP)

                ' The user name is sent first. The reply may carry the success prefix, meaning no
                ' password is needed, or the intermediate prefix that asks for the password.
                blnResponse = Me.CMD_Send(StringResources.aaf(322693048) & Me.User, True)
                strResponse = Me.CMD_Reply()

                If Not blnResponse OrElse (Not strResponse.StartsWith(StringResources.aaf(322693022)) AndAlso Not strResponse.StartsWith(StringResources.aaf(322693068))) Then
                    CMD_Disconnect()
                    Return False
                End If

                ' The password is sent only after the intermediate prefix. Any other reply has
                ' already ended the attempt above.
                If strResponse.StartsWith(StringResources.aaf(322693068)) Then
                    blnResponse = Me.CMD_Send(StringResources.aaf(322693076) & Me.Pass, True)
                    strResponse = Me.CMD_Reply()
                    If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If
                End If

                Me.blnConnected = True

            Case AwFtpsType.Implicit
                Try
                    Me.tcpFTP.Connect(Host, Port)
                    ' Implicit mode runs the TLS handshake before reading anything, so the
                    ' greeting itself arrives encrypted. A failed handshake leaves strmPI as
                    ' Nothing, CMD_Reply returns an empty string and the prefix check disconnects.
                    Me.strmPI = Me.StartTLS(Me.tcpFTP)
                    strResponse = Me.CMD_Reply()
                    If Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If
                Catch
                    CMD_Disconnect()
                    Return False
                End Try

                ' Two setup commands are sent after the greeting and before the login; CMD_Data
                ' uses the same two before protected transfers. Each one must get the success
                ' prefix.
                If m_securityMode <> AwSecurityMode.None Then
                    blnResponse = Me.CMD_Send(StringResources.aaf(322693080), True)
                    strResponse = Me.CMD_Reply()
                    If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If

                    blnResponse = Me.CMD_Send(StringResources.aaf(322693101), True)
                    strResponse = Me.CMD_Reply()
                    If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                        CMD_Disconnect()
                        Return False
                    End If

                    blnResponse = Me.CMD_Send(StringResources.aaf(322693048) & Me.User, True)
                    strResponse = Me.CMD_Reply()
                    If Not blnResponse OrElse (Not strResponse.StartsWith(StringResources.aaf(322693022)) AndAlso Not strResponse.StartsWith(StringResources.aaf(322693068))) Then
                        CMD_Disconnect()
                        Return False
                    End If

                    If strResponse.StartsWith(StringResources.aaf(322693068)) Then
                        blnResponse = Me.CMD_Send(StringResources.aaf(322693076) & Me.Pass, True)
                        strResponse = Me.CMD_Reply()
                        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                            CMD_Disconnect()
                            Return False
                        End If
                    End If

                    Me.blnConnected = True
                End If
        End Select

        Return True

    End Function

    Private Function CMD_Disconnect() As Boolean
        'Verbindung zum Server trennen
        Dim strResponse As String
        Dim blnResponse As Boolean = True

        ' Sends the closing command first. If strmPI is already Nothing, CMD_Send returns False
        ' and CMD_Reply returns an empty string, so the result is False but the sockets are still
        ' cleaned up below.
        blnResponse = CMD_Send(StringResources.aaf(322693118), True)
        strResponse = CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then blnResponse = False

        ' The Finally clears both references and the connected flag, even if closing throws; later
        ' calls then see no control stream and fail fast.
        Try
            If Me.strmPI IsNot Nothing Then Me.strmPI.Close()
            Me.tcpFTP.Close()
        Catch
            blnResponse = False
        Finally
            Me.strmPI = Nothing
            Me.tcpFTP = Nothing
            Me.blnConnected = False
        End Try
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return blnResponse
    End Function

    Private Sub Abort_Connection()
        'Datentransfer abbrechen und Verbindung trennen

        Try
            ' Closes without any protocol exchange. A missing TcpClient throws inside the Try and
            ' is ignored, and the Finally still clears the state.
            If Me.strmPI IsNot Nothing Then Me.strmPI.Close()
            Me.tcpFTP.Close()
        Catch
        Finally
            Me.strmPI = Nothing
            Me.tcpFTP = Nothing
            Me.blnConnected = False
        End Try

        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    Private Function CMD_Working_Directory() As String
        'Arbeitsverzeichnis abfragen
        Dim strResponse As String
        Dim blnResponse As Boolean
        Dim rgxDir As Regex
        Dim matEx As Match
        Dim Regexp As String
        Dim strDir As String

        ' The directory is pulled out of the reply with the resource pattern and surrounding
        ' double quotes are trimmed. If nothing matches, Match.ToString gives an empty string,
        ' which is returned.
        blnResponse = Me.CMD_Send(StringResources.aaf(322692613), True)
        strResponse = CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Fehler
            strDir = String.Empty
        Else
            Regexp = StringResources.aaf(322692619)
            rgxDir = New Regex(Regexp)
            matEx = rgxDir.Match(strResponse)
            strDir = matEx.ToString
            strDir = strDir.Trim(""""c)
        End If

        Return strDir

    End Function

    Private Function CMD_ChangeWorkingDirectory(ByVal RemoteDir As String) As Boolean
        'Arbeitsverzeichnis ändern
        Dim strResponse As String
        Dim blnResponse As Boolean

        blnResponse = Me.CMD_Send(StringResources.aaf(322692639) & RemoteDir, True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            Return False
        End If

        Return True

    End Function

    Private Function CMD_ChangeToParentDirectory() As Boolean
        'zum übergeordneten Verzeichnis wechseln
        Dim strResponse As String
        Dim blnResponse As Boolean

        blnResponse = Me.CMD_Send(StringResources.aaf(322692642), True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Fehler
            Return False
        End If

        Return True

    End Function

    Private Function CMD_CreateDirectory(ByVal DirName As String) As Boolean
        'neues Verzeichnis erstellen
        Dim strResponse As String
        Dim blnResponse As Boolean

        ' A single request for the whole path is tried first. Only a failed send returns False at
        ' once; a negative reply falls through to creating the path step by step.
        blnResponse = Me.CMD_Send(StringResources.aaf(322692649) & DirName, True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse Then
            'Fehler
            Return False
        End If

        If Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Verzeichnisse einzeln anlegen
            Dim strParts() As String = DirName.Split("/"c)
            Dim strPath As String = String.Empty
            ' For "a/b/c" the checks run on "a", then on "a", the separator and "b", and so on.
            ' Existing directories are passed over, a file in the way returns False, and each
            ' missing level is created. An empty segment from a leading or doubled slash is not
            ' checked but still adds a separator.
            For Each strPart As String In strParts
                strPath &= strPart
                If strPart <> String.Empty Then
                    Select Case CMD_ItemType(strPath)
                        Case PathKind.Directory
                        Case PathKind.File
                            Return False
                        Case PathKind.NotExisting
                            blnResponse = Me.CMD_Send(StringResources.aaf(322692649) & strPath, True)
                            strResponse = Me.CMD_Reply()
                            If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                                Return False
                            End If
                    End Select
                End If
                strPath &= StringResources.aaf(322692668)
            Next strPart
        End If

        Return True

    End Function

    Private Function CMD_DeleteFile(ByVal FileName As String) As Boolean
        'Datei löschen
        Dim strResponse As String
        Dim blnResponse As Boolean

        blnResponse = Me.CMD_Send(StringResources.aaf(322692676) & FileName, True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Fehler
            Return False
        End If

        Return True

    End Function

    Private Function CMD_DeleteDirectory(ByVal DirName As String) As Boolean
        'Ordner mit Inhalt löschen
        Dim itmsFolders() As FileEntry, itmsFiles() As FileEntry
        Dim strResponse As String
        Dim blnReturn As Boolean = True
        ' Files are deleted first, then each subfolder recursively, then the folder itself. A
        ' failure is recorded and the remaining deletions still run, so the result is False if any
        ' single step failed.
        itmsFiles = Me.CMD_ListDirectory(DirName, False, False, False, True)
        Dim blnResponse As Boolean

        For Each itm As FileEntry In itmsFiles
            ' Saving Cursor.Current, calling Application.DoEvents and restoring the cursor lets
            ' queued UI messages run between steps while the cursor chosen before the call stays
            ' in place. The same pattern appears in every loop below.
            Dim cursorstate As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            blnResponse = CMD_DeleteFile(DirName & StringResources.aaf(322692668) & itm.FileName)
            If Not blnResponse Then blnReturn = False
        Next itm

        ' A second listing is made after the file deletions, so it reflects the folder as it is
        ' now.
        itmsFolders = Me.CMD_ListDirectory(DirName, False, False, True, False)
        For Each itm As FileEntry In itmsFolders
            Dim cursorstate As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            blnResponse = CMD_DeleteDirectory(DirName & StringResources.aaf(322692668) & itm.FileName)
            If Not blnResponse Then blnReturn = False
        Next itm

        ' The folder is removed even if some children failed. The server's reply then decides
        ' whether this last step succeeds.
        blnResponse = Me.CMD_Send(StringResources.aaf(322692680) & DirName, True)
        strResponse = Me.CMD_Reply()
        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            blnReturn = False
        End If

        Return blnReturn

    End Function

    Private Function CMD_Rename(ByVal CurrentName As String, ByVal NewName As String) As Boolean
        'Datei-/Ordnernamen ändern
        Dim strResponse As String
        Dim blnResponse As Boolean

        ' Renaming is a two-step exchange. The first command must get the intermediate prefix, the
        ' same one the login treats as a request for the password, and only then is the new name
        ' sent.
        blnResponse = Me.CMD_Send(StringResources.aaf(322692703) & CurrentName, True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693068)) Then Return False

        blnResponse = Me.CMD_Send(StringResources.aaf(322692707) & NewName, True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then Return False

        Return True

    End Function

    Private Function CMD_Type(ByVal DataType As FtpSession) As Boolean
        'Übertragungsart setzen
        Dim strResponse As String
        Dim blnResponse As Boolean

        ' Only Ascii and Binary are mapped to commands. Any other FtpSession value returns False
        ' without sending anything, so blnCanIssue is not touched.
        Select Case DataType
            Case FtpSession.Ascii
                blnResponse = Me.CMD_Send(StringResources.aaf(322692727), True)
            Case FtpSession.Binary
                blnResponse = Me.CMD_Send(StringResources.aaf(322692728), True)
            Case Else
                'Fehler
                Return False
        End Select
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Fehler
            Return False
        End If

        Return True

    End Function

    Private Function CMD_Listing(ByVal DirName As String) As String
        'Verzeichnisinhalte
        Dim dtsData As Stream
        Dim tcpData As TcpClient
        Dim strResponse As String
        Dim strData As String

        ' Listings always use ASCII type. CMD_Data returns Nothing if the type, port setup or
        ' command is rejected, and then no closing reply is read here.
        tcpData = Me.CMD_Data(StringResources.aaf(322692749), DirName, FtpSession.Ascii)
        If tcpData Is Nothing Then Return String.Empty

        dtsData = Me.dataStream(tcpData)
        If dtsData Is Nothing Then Return String.Empty

        strData = String.Empty
        ' The whole listing is gathered into one string. Each chunk is decoded separately with
        ' FtpEncoding and appended.
        Dim bData(Me.BufferLength_DT - 1) As Byte
        Try
            Do
                Dim cursorstate As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                ' The loop ends when Read returns 0, which means the server closed the data
                ' socket. Decoding a zero-length chunk adds nothing, so appending before the check
                ' is harmless.
                Dim rcv As Integer = dtsData.Read(bData, 0, bData.Length)
                strData &= Me.FtpEncoding.GetString(bData, 0, rcv)
                If rcv <= 0 Then Exit Do
            Loop
        Catch
            strData = String.Empty
        Finally
            dtsData.Close()
            tcpData.Close()
        End Try
        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' The closing reply on the control connection must be read after the data socket is
        ' closed. This also releases blnCanIssue, which is held since the preliminary reply.
        ' Without the success prefix the collected text is discarded.
        strResponse = Me.CMD_Reply()
        If Not strResponse.StartsWith(StringResources.aaf(322693022)) Then strData = String.Empty

        Return strData

    End Function

    Private Function CMD_Upload(ByVal strmData As Stream, ByVal itmName As String, ByVal localDirName As String, ByVal remoteDirName As String, ByVal displayFileName As String, ByVal actNum As Integer, ByVal numOfItems As Integer, ByVal numOfBytes As Long, ByVal totalNumOfBytes As Long, ByVal currentNumOfBytes As Long, ByVal transferMode As AwTransferMode, ByVal workerUpload As Boolean) As TransferOutcome
        Dim bData() As Byte
        Dim dtsData As Stream
        Dim tcpData As TcpClient
        Dim strResponse As String
        Dim awrResponse As TransferOutcome = TransferOutcome.Success
        Dim TM As FtpSession

        ' Auto looks only at the extension of the remote path. Any other mode value falls back to
        ' ASCII.
        Select Case transferMode
            Case AwTransferMode.Auto
                If IsAscii_Extension(Path.GetExtension(remoteDirName)) Then
                    TM = FtpSession.Ascii
                Else
                    TM = FtpSession.Binary
                End If
            Case AwTransferMode.Ascii
                TM = FtpSession.Ascii
            Case AwTransferMode.Binary
                TM = FtpSession.Binary
            Case Else
                TM = FtpSession.Ascii
        End Select

        ' The remote path is sent as the argument of the store command. The data socket is open
        ' and the preliminary reply has arrived when this returns.
        tcpData = Me.CMD_Data(StringResources.aaf(322692752), remoteDirName, TM)
        If tcpData Is Nothing Then Return TransferOutcome.Failed

        dtsData = Me.dataStream(tcpData)
        If dtsData Is Nothing Then Return TransferOutcome.Failed

        bData = New Byte(Me.BufferLength_DT - 1) {}
        Try
            Dim nobt As Long = 0
            Dim rcv As Integer
            Dim handler As ProgressHandler
            ' One event is raised before any data moves, with 0 bytes for the file, so a progress
            ' display can show the file as started.
            If workerUpload Then
                handler = m_progress
                If handler IsNot Nothing Then
                    handler.Invoke(Me, New FileTransferEventArgs(itmName, localDirName, remoteDirName, displayFileName, actNum, numOfItems, numOfBytes, totalNumOfBytes, nobt, currentNumOfBytes, TM, ProgressPhase.Upload))
                End If
            End If
            Do
                Dim cursorstate As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                ' The stop flag is checked before each chunk. Bytes already written stay on the
                ' server, and the outcome becomes Aborted.
                If Me.StopTransfer Then
                    awrResponse = TransferOutcome.Aborted
                    Exit Do
                End If
                ' nobt counts bytes of this file and currentNumOfBytes counts bytes of the whole
                ' batch. currentNumOfBytes is ByVal, so the caller updates its own counter
                ' separately.
                rcv = strmData.Read(bData, 0, bData.Length)
                dtsData.Write(bData, 0, rcv)
                dtsData.Flush()
                nobt += rcv
                currentNumOfBytes += rcv
                If workerUpload Then
                    handler = m_progress
                    If handler IsNot Nothing Then
                        handler.Invoke(Me, New FileTransferEventArgs(itmName, localDirName, remoteDirName, displayFileName, actNum, numOfItems, numOfBytes, totalNumOfBytes, nobt, currentNumOfBytes, TM, ProgressPhase.Upload))
                    End If
                End If
                ' The final pass reads 0 bytes, writes nothing and still raises a progress event,
                ' so the last event carries the full byte count before the loop ends.
                If rcv <= 0 Then Exit Do
            Loop
        Catch
            awrResponse = TransferOutcome.Failed
        Finally
            dtsData.Close()
            tcpData.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        ' The closing reply is always read to release blnCanIssue. It decides the outcome only
        ' when no cancellation was requested, so an aborted upload stays Aborted whatever the
        ' server replies.
        strResponse = Me.CMD_Reply()
        If Not Me.StopTransfer AndAlso Not strResponse.StartsWith(StringResources.aaf(322693022)) Then awrResponse = TransferOutcome.Failed

        Return awrResponse

    End Function

    Private Function Upload_Folder(ByVal displayFolderName As String, ByVal localDirName As String, ByVal remoteDirName As String, ByRef actNum As Integer, ByVal numOfItems As Integer, ByVal numOfBytes As Long, ByRef currentNumOfBytes As Long, ByVal transferMode As AwTransferMode, ByVal workerUpload As Boolean, ByVal includingSubDirectories As Boolean) As TransferOutcome
        Dim Response As TransferOutcome = TransferOutcome.Success
        Dim Files() As String

        ' A missing remote folder is created, including missing parent levels through
        ' CMD_CreateDirectory. If that fails, no files are sent.
        If Me.CMD_ItemType(remoteDirName) = PathKind.NotExisting Then
            If Not Me.CMD_CreateDirectory(remoteDirName) Then Return TransferOutcome.Failed
        End If

        'Get All Files into the Directory to Upload
        Files = Directory.GetFiles(localDirName)
        Dim cursorstate As Cursor
        Dim strRemoteFile As String
        Dim fiInfo As FileInfo
        Dim fileResponse As TransferOutcome
        Dim strLocalFile As String
        ' Only files directly in this folder are handled here; subfolders follow after all files.
        For Each strFile As String In Files
            cursorstate = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            If Me.StopTransfer Then Return TransferOutcome.Aborted
            fiInfo = New FileInfo(strFile)
            ' The local path is rebuilt with the local separator resource and the remote path with
            ' the remote one, so each side uses its own form.
            strLocalFile = localDirName & StringResources.aaf(322692775) & fiInfo.Name
            strRemoteFile = remoteDirName & StringResources.aaf(322692668) & fiInfo.Name
            Try
                Using strmData As New FileStream(strLocalFile, FileMode.Open, FileAccess.Read)
                    fileResponse = Me.CMD_Upload(strmData, displayFolderName, strLocalFile, strRemoteFile, fiInfo.Name, actNum, numOfItems, fiInfo.Length, numOfBytes, currentNumOfBytes, transferMode, workerUpload)
                    strmData.Close()
                End Using
            Catch
                fileResponse = TransferOutcome.Failed
            End Try
            ' Abort stops the whole tree at once, while a failure is remembered and the next file
            ' is still tried.
            If fileResponse = TransferOutcome.Aborted Then Return TransferOutcome.Aborted
            If fileResponse = TransferOutcome.Failed Then Response = TransferOutcome.Failed
            ' Counters advance by the local file size whether the upload worked or not. With files
            ' of 100 and 300 bytes, the second file starts at actNum 1 and currentNumOfBytes 100,
            ' so overall progress still reaches the total of 400.
            actNum += 1
            currentNumOfBytes += fiInfo.Length
        Next strFile

        'Get All Folders into the Directory to Upload
        If includingSubDirectories Then
            ' Subfolders are recursed with includingSubDirectories True, and the ByRef counters
            ' keep counting across all levels.
            Dim Folders() As String = Directory.GetDirectories(localDirName)
            For Each Folder As String In Folders
                cursorstate = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                If Me.StopTransfer Then Return TransferOutcome.Aborted
                Dim dirinfo As New DirectoryInfo(Folder)
                Dim strLocalDir As String = Folder
                Dim strRemoteDir As String = remoteDirName & StringResources.aaf(322692668) & dirinfo.Name
                Dim fldResponse As TransferOutcome = Upload_Folder(displayFolderName, strLocalDir, strRemoteDir, actNum, numOfItems, numOfBytes, currentNumOfBytes, transferMode, workerUpload, True)
                If fldResponse = TransferOutcome.Aborted Then Return TransferOutcome.Aborted
                If fldResponse = TransferOutcome.Failed Then Response = TransferOutcome.Failed
            Next Folder
        End If

        Return Response

    End Function

    Private Function CMD_Download(ByVal strmData As Stream, ByVal itmName As String, ByVal remoteDirName As String, ByVal localDirName As String, ByVal displayFileName As String, ByVal actNum As Integer, ByVal numOfItems As Integer, ByVal numOfBytes As Long, ByVal totalNumOfBytes As Long, ByVal currentNumOfBytes As Long, ByVal transferMode As AwTransferMode, ByVal workerDownload As Boolean) As TransferOutcome
        Dim bData() As Byte
        Dim dtsData As Stream
        Dim tcpData As TcpClient
        Dim strResponse As String
        Dim awrResponse As TransferOutcome = TransferOutcome.Success
        Dim TM As FtpSession

        ' The same mode rule as uploads. Auto checks the remote file's extension, and unknown
        ' modes fall back to ASCII.
        Select Case transferMode
            Case AwTransferMode.Auto
                If IsAscii_Extension(Path.GetExtension(remoteDirName)) Then
                    TM = FtpSession.Ascii
                Else
                    TM = FtpSession.Binary
                End If
            Case AwTransferMode.Ascii
                TM = FtpSession.Ascii
            Case AwTransferMode.Binary
                TM = FtpSession.Binary
            Case Else
                TM = FtpSession.Ascii
        End Select

        ' The retrieve command gets the remote path as its argument; a failure to open the channel
        ' returns Failed without reading a closing reply.
        tcpData = Me.CMD_Data(StringResources.aaf(322692783), remoteDirName, TM)
        If tcpData Is Nothing Then Return TransferOutcome.Failed

        dtsData = Me.dataStream(tcpData)
        If dtsData Is Nothing Then Return TransferOutcome.Failed

        bData = New Byte(Me.BufferLength_DT - 1) {}
        Try
            Dim nobt As Long = 0
            Dim rcv As Integer
            Dim handler As ProgressHandler
            If workerDownload Then
                handler = m_progress
                If handler IsNot Nothing Then
                    handler.Invoke(Me, New FileTransferEventArgs(itmName, remoteDirName, localDirName, displayFileName, actNum, numOfItems, numOfBytes, totalNumOfBytes, nobt, currentNumOfBytes, TM, ProgressPhase.Download))
                End If
            End If
            Do
                Dim cursorstate As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                If Me.StopTransfer Then
                    awrResponse = TransferOutcome.Aborted
                    Exit Do
                End If
                ' Data is written to the caller's stream as it arrives. When the server closes the
                ' data socket, Read returns 0 and ends the loop after one last progress event.
                rcv = dtsData.Read(bData, 0, bData.Length)
                strmData.Write(bData, 0, rcv)
                strmData.Flush()
                nobt += rcv
                currentNumOfBytes += rcv
                If workerDownload Then
                    handler = m_progress
                    If handler IsNot Nothing Then
                        handler.Invoke(Me, New FileTransferEventArgs(itmName, remoteDirName, localDirName, displayFileName, actNum, numOfItems, numOfBytes, totalNumOfBytes, nobt, currentNumOfBytes, TM, ProgressPhase.Download))
                    End If
                End If
                If rcv <= 0 Then Exit Do
            Loop
        Catch
            awrResponse = TransferOutcome.Failed
        Finally
            dtsData.Close()
            tcpData.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        ' Same rule as uploads. The closing reply always releases blnCanIssue, and it changes the
        ' outcome only when no cancellation was requested.
        strResponse = Me.CMD_Reply()
        If Not Me.StopTransfer AndAlso Not strResponse.StartsWith(StringResources.aaf(322693022)) Then awrResponse = TransferOutcome.Failed

        Return awrResponse

    End Function

    Private Function Download_Folder(ByVal displayFolderName As String, ByVal remoteDirName As String, ByVal localDirName As String, ByRef actNum As Integer, ByVal numOfItems As Integer, ByVal numOfBytes As Long, ByRef currentNumOfBytes As Long, ByVal transferMode As AwTransferMode, ByVal workerDownload As Boolean, ByVal includingSubDirectories As Boolean) As TransferOutcome
        Dim itms() As FileEntry
        Dim Response As TransferOutcome = TransferOutcome.Success

        ' Creates the local folder if needed. If creation fails, nothing is listed or downloaded.
        If Not Directory.Exists(localDirName) Then
            Try
                Directory.CreateDirectory(localDirName)
            Catch
                Return TransferOutcome.Failed
            End Try
        End If

        ' Only files are listed here. A listing that fails gives an empty array, so the folder
        ' counts as empty and not as failed.
        itms = Me.CMD_ListDirectory(remoteDirName, False, False, False, True)
        Dim cursorstate As Cursor
        Dim strLocalFile As String
        Dim fileResponse As TransferOutcome
        Dim strFilePath As String
        Dim itmResponse As TransferOutcome
        For Each it As FileEntry In itms
            fileResponse = TransferOutcome.Success
            cursorstate = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            If Me.StopTransfer Then Return TransferOutcome.Aborted
            strFilePath = remoteDirName & StringResources.aaf(322692668) & it.FileName
            strLocalFile = localDirName & StringResources.aaf(322692775) & it.FileName
            ' Remote names come from the server listing. A name that would resolve outside
            ' localDirName is not written; it is still counted in actNum and currentNumOfBytes so
            ' overall progress keeps adding up.
            If Not IsInsideFolder(localDirName, strLocalFile) Then
                Response = TransferOutcome.Failed
                actNum += 1
                currentNumOfBytes += it.FileLength
                Continue For
            End If
            Try
                ' FileMode.Create truncates an existing local file before the download starts.
                Using strmData As New FileStream(strLocalFile, FileMode.Create, FileAccess.Write)
                    fileResponse = Me.CMD_Download(strmData, displayFolderName, strFilePath, strLocalFile, it.FileName, actNum, numOfItems, it.FileLength, numOfBytes, currentNumOfBytes, transferMode, workerDownload)
                    strmData.Close()
                End Using
            Catch
                Response = TransferOutcome.Failed
            End Try
            If fileResponse = TransferOutcome.Aborted Then Return TransferOutcome.Aborted
            If fileResponse = TransferOutcome.Failed Then Response = TransferOutcome.Failed
            actNum += 1
            currentNumOfBytes += it.FileLength
        Next it

        ' Folders are listed in a second pass, and each subfolder gets the same containment check
        ' as the files before it is recursed into.
        If includingSubDirectories Then
            itms = Me.CMD_ListDirectory(remoteDirName, False, False, True, False)
            For Each it As FileEntry In itms
                cursorstate = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                If Me.StopTransfer Then Return TransferOutcome.Aborted
                Dim fldPath As String = remoteDirName & StringResources.aaf(322692668) & it.FileName
                Dim fldDisplayPath As String = localDirName & StringResources.aaf(322692775) & it.FileName
                ' A folder name that resolves outside the current local folder is skipped and
                ' marks the result as Failed. Its contents are not counted, so progress totals for
                ' that branch are never reached.
                If Not IsInsideFolder(localDirName, fldDisplayPath) Then
                    Response = TransferOutcome.Failed
                    Continue For
                End If
                itmResponse = Download_Folder(displayFolderName, fldPath, fldDisplayPath, actNum, numOfItems, numOfBytes, currentNumOfBytes, transferMode, workerDownload, True)
                If itmResponse = TransferOutcome.Aborted Then Return TransferOutcome.Aborted
                If itmResponse = TransferOutcome.Failed Then Response = TransferOutcome.Failed
            Next it
        End If

        Return Response

    End Function

    Private Function CMD_FilePermissions(ByVal dir As String, ByVal numeric As Boolean) As String
        Dim itms() As FileEntry
        Dim strData As String = String.Empty

        ' The listing includes the entry for the current name. A single entry, as when the path
        ' itself is listed as one item, gives its permissions directly.
        itms = Me.CMD_ListDirectory(dir, True, False, False, True)
        If itms.Length = 1 Then
            If numeric Then
                strData = itms(0).PermissionNumber
            Else
                strData = itms(0).Permission
            End If
        Else
            ' With several entries only the one carrying the current-entry name is used. No match
            ' leaves the result empty.
            For Each it As FileEntry In itms
                If it.FileName = StringResources.aaf(322692257) Then
                    If numeric Then
                        strData = it.PermissionNumber
                    Else
                        strData = it.Permission
                    End If
                    Exit For
                End If
            Next it
        End If

        Return strData

    End Function

    Private Function CMD_ListDirectory(ByVal itmInQuestion As String, ByVal includeCurrent As Boolean, ByVal includeParent As Boolean, ByVal includeFolders As Boolean, ByVal includeFiles As Boolean) As FileEntry()
        Dim i As Integer
        Dim blnAwD As Boolean
        Dim Itms_Check() As String
        ' The raw listing decides everything. An empty or failed listing returns an empty array,
        ' not Nothing, so callers can loop over it without a check.
        Dim strData As String = Me.CMD_Listing(itmInQuestion)
        If strData = String.Empty Then Return New FileEntry() {}

        Dim mcAwR As MatchCollection
        Dim itms() As FileEntry, itmsResult() As FileEntry
        Dim regAwR As Regex
        Dim strRegexp As String
        Dim blnAwR As Boolean = False
        blnAwD = False

        'Check Server Format
        strRegexp = StringResources.aaf(322692786)
        ' The listing format is detected once for the whole text. The first pattern selects the
        ' format parsed with GetUnixDate and permission fields, and the second, tried only if the
        ' first finds nothing, selects the format parsed with GetWinDate.
        regAwR = New Regex(strRegexp)
        mcAwR = regAwR.Matches(strData)
        Dim mcAwD As MatchCollection
        Dim regAwD As Regex
        ' Each matched line is stored with its trailing carriage return removed, so names do not
        ' end in a control character.
        If 0 < mcAwR.Count Then
            blnAwR = True
            Itms_Check = New String(mcAwR.Count - 1) {}
            For i = 0 To mcAwR.Count - 1
                Itms_Check(i) = mcAwR(i).ToString.TrimEnd(ControlChars.Cr)
            Next i
        Else
            ' If neither pattern matches any line, the result is empty even when the server sent
            ' text.
            strRegexp = StringResources.aaf(322692821)
            regAwD = New Regex(strRegexp)
            mcAwD = regAwD.Matches(strData)
            If 0 < mcAwD.Count Then
                blnAwD = True
                Itms_Check = New String(mcAwD.Count - 1) {}
                For i = 0 To mcAwD.Count - 1
                    Itms_Check(i) = mcAwD(i).ToString.TrimEnd(ControlChars.Cr)
                Next i
            Else
                Return New FileEntry() {}
            End If
        End If

        ' The array is sized to one slot per matched line. Entries that are filtered out leave
        ' slots unused, and the result is trimmed later.
        itms = New FileEntry(Itms_Check.Length - 1) {}
        i = 0

        Dim strDirName As String
        Dim strItmName As String
        Dim regDirName As Regex, matDirName As Match
        Dim strPre As String
        Dim stcList() As String
        Dim blnInclude As Boolean
        Dim perm As PermissionParser
        For Each strItmCheck As String In Itms_Check

            strPre = String.Empty
            If blnAwR Then
                strPre = StringResources.aaf(322692833)
            ElseIf blnAwD Then
                strPre = StringResources.aaf(322692863)
            End If

            ' The prefix pattern matches the leading columns of a line. Whatever follows, trimmed,
            ' is taken as the item name, so names containing spaces are kept whole.
            regDirName = New Regex(strPre)
            matDirName = regDirName.Match(strItmCheck)
            strDirName = matDirName.ToString
            strItmName = strItmCheck.Replace(strDirName, String.Empty).Trim
            ' Repeated replacement collapses any run of the doubled whitespace resource into one
            ' separator, so the split below gives one field per column and no empty fields.
            While strDirName.IndexOf(StringResources.aaf(322691341)) >= 0
                strDirName = strDirName.Replace(StringResources.aaf(322691341), StringResources.aaf(322693014))
            End While
            stcList = strDirName.Trim.Split(" "c)

            If blnAwR Then
                ' Only lines with exactly 8 leading fields are used; others are skipped. Field 0
                ' holds the type letter followed by the permission characters, field 2 the owner,
                ' field 4 the size, and fields 5 to 7 the date parts.
                If stcList.Length = 8 Then
                    If stcList(0).ToLower.StartsWith(StringResources.aaf(322691346)) Then
                        Select Case strItmName
                            Case StringResources.aaf(322692257)
                                blnInclude = includeCurrent
                            Case StringResources.aaf(322691354)
                                blnInclude = includeParent
                            Case Else
                                blnInclude = includeFolders
                        End Select

                        If blnInclude Then
                            i += 1
                            ' The first character of field 0 is the type marker, so only the rest
                            ' is handed to PermissionParser.
                            perm = New PermissionParser(stcList(0).Substring(1))
                            itms(i - 1) = New FileEntry()
                            With itms(i - 1)
                                .IsDirectory = True
                                .FileName = strItmName
                                Try
                                    ' A size that does not parse leaves FileLength at its default
                                    ' and does not drop the entry.
                                    .FileLength = Long.Parse(stcList(4))
                                Catch
                                End Try
                                .FileExtension = String.Empty
                                .FileDateTime = Me.GetUnixDate(stcList(5), stcList(6), stcList(7))
                                .PermissionNumber = perm.GetNumericForm()
                                .Permission = perm.GetTextForm()
                                .Owner = stcList(2)
                            End With
                        End If
                    End If
                    ' File entries are decided independently of the directory test above and
                    ' depend only on includeFiles and the type prefix of field 0.
                    If includeFiles AndAlso stcList(0).ToLower.StartsWith(StringResources.aaf(322691363)) Then
                        i += 1
                        perm = New PermissionParser(stcList(0).Substring(1))
                        itms(i - 1) = New FileEntry()
                        With itms(i - 1)
                            .IsDirectory = False
                            .FileName = strItmName
                            Try
                                .FileLength = Long.Parse(stcList(4))
                            Catch
                            End Try
                            .FileExtension = Path.GetExtension(strItmName).TrimStart("."c)
                            .FileDateTime = Me.GetUnixDate(stcList(5), stcList(6), stcList(7))
                            .PermissionNumber = perm.GetNumericForm()
                            .Permission = perm.GetTextForm()
                            .Owner = stcList(2)
                        End With
                    End If
                End If
            ElseIf blnAwD AndAlso stcList.Length = 3 Then
                ' In this format a line has three fields: date, time, and either the directory
                ' marker or the size. The marker decides the type, and the first two fields are
                ' joined and parsed by GetWinDate.
                If stcList(2).ToLower = StringResources.aaf(322691371) Then
                    Select Case strItmName
                        Case StringResources.aaf(322692257)
                            blnInclude = includeCurrent
                        Case StringResources.aaf(322691354)
                            blnInclude = includeParent
                        Case Else
                            blnInclude = includeFolders
                    End Select

                    If blnInclude Then
                        i += 1
                        itms(i - 1) = New FileEntry()
                        With itms(i - 1)
                            .IsDirectory = True
                            .FileName = strItmName
                            .FileLength = 0
                            .FileExtension = String.Empty
                            .FileDateTime = Me.GetWinDate(stcList(0) & StringResources.aaf(322693014) & stcList(1))
                            .PermissionNumber = String.Empty
                            .Permission = String.Empty
                            .Owner = String.Empty
                        End With
                    End If
                End If
                ' Every line without the directory marker counts as a file, and its third field is
                ' parsed as the size. This format gives no permissions or owner, so those stay
                ' empty.
                If includeFiles AndAlso stcList(2).ToLower <> StringResources.aaf(322691371) Then
                    i += 1
                    itms(i - 1) = New FileEntry()
                    With itms(i - 1)
                        .IsDirectory = False
                        .FileName = strItmName
                        Try
                            .FileLength = Long.Parse(stcList(2))
                        Catch
                        End Try
                        .FileExtension = Path.GetExtension(strItmName).TrimStart("."c)
                        .FileDateTime = Me.GetWinDate(stcList(0) & StringResources.aaf(322693014) & stcList(1))
                        .PermissionNumber = String.Empty
                        .Permission = String.Empty
                        .Owner = String.Empty
                    End With
                End If
            End If
        Next strItmCheck

        ' Only the i entries that were kept are copied and sorted with RemoteEntryComparer. With 5
        ' matched lines of which 3 pass the filters, the result has length 3.
        itmsResult = New FileEntry(i - 1) {}
        Array.Copy(itms, 0, itmsResult, 0, i)
        Array.Sort(itmsResult, New RemoteEntryComparer())
        Return itmsResult

    End Function

    Private Function CMD_Folder_Status(ByVal itmFolder As String, ByVal IncludingSubFolders As Boolean) As DirectorySize
        Dim itms() As FileEntry
        Dim itmF As DirectorySize

        itmF = New DirectorySize()
        itmF.FileCount = 0
        itmF.TotalBytes = 0

        ' Lists files and folders of one directory. File entries add to the counts, and folders
        ' are descended into only when IncludingSubFolders is set. A folder holding files of 10
        ' and 20 bytes and a subfolder with one 5-byte file gives 3 files and 35 bytes.
        itms = CMD_ListDirectory(itmFolder, False, False, True, True)
        Dim itmFSub As DirectorySize
        For Each itm As FileEntry In itms
            Dim cursorstate As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            ' A cancel request ends the loop with the counts collected so far; the caller gets a
            ' partial total, not an error.
            If Me.StopTransfer Then
                Exit For
            End If
            If Not itm.IsDirectory Then
                itmF.FileCount += 1
                itmF.TotalBytes += itm.FileLength
            ElseIf IncludingSubFolders Then
                itmFSub = CMD_Folder_Status(itmFolder & StringResources.aaf(322692668) & itm.FileName, True)
                itmF.FileCount += itmFSub.FileCount
                itmF.TotalBytes += itmFSub.TotalBytes
            End If
        Next itm

        Return itmF

    End Function

    Private Function CMD_ItemType(ByVal itmInQuestion As String) As PathKind
        ' Lists the path itself with the current entry included. Exactly one entry decides the
        ' type directly.
        Dim itms() As FileEntry = CMD_ListDirectory(itmInQuestion, True, False, True, True)
        If itms.Length = 1 Then
            If itms(0).IsDirectory Then Return PathKind.Directory
            Return PathKind.File
        End If

        ' With several entries the path is a folder listing, and the entry carrying the
        ' current-entry name gives the type. If there is none, or the listing failed, the result
        ' is NotExisting.
        For Each itm As FileEntry In itms
            If itm.FileName = StringResources.aaf(322692257) Then
                If itm.IsDirectory Then Return PathKind.Directory
                Return PathKind.File
            End If
        Next itm

        Return PathKind.NotExisting

    End Function

    Private Function CMD_System() As String
        'Systeminfo
        Dim strResponse As String
        Dim blnResponse As Boolean
        Dim strTemp() As String

        ' Returns only the second space-separated word of a successful reply, so "code word more"
        ' gives "word". A reply without a space gives an empty string.
        blnResponse = Me.CMD_Send(StringResources.aaf(322691391), True)
        strResponse = Me.CMD_Reply()

        If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            'Fehler
            Return String.Empty
        End If

        ' Splitting on single spaces means a reply with two spaces after the code would return an
        ' empty second word.
        strTemp = strResponse.Split(" "c)
        If strTemp.Length < 2 Then
            Return String.Empty
        End If
        Return strTemp(1)

    End Function

    Private Function CMD_Data(ByVal Command As String, ByVal AddOnCommand As String, ByVal DataType As FtpSession) As TcpClient
        'Passive / Active connection

        If Me.m_securityMode <> AwSecurityMode.None Then
            ' With any security mode, every transfer first repeats the two protection commands.
            ' The second one depends on sslDataChannel and must match the wrapping dataStream
            ' applies later. Their replies are read so blnCanIssue is released, but they are not
            ' checked.
            Me.CMD_Send(StringResources.aaf(322693080), True)
            Me.CMD_Reply()
            If sslDataChannel Then
                Me.CMD_Send(StringResources.aaf(322693101), True)
                Me.CMD_Reply()
            Else
                Me.CMD_Send(StringResources.aaf(322691394), True)
                Me.CMD_Reply()
            End If
        End If

        Dim tcp As TcpClient
        Dim strResponse As String
        ' The transfer type is set before every data connection, so the type left by an earlier
        ' transfer never carries over.
        Dim blnResponse As Boolean = Me.CMD_Type(DataType)
        If Not blnResponse Then Return Nothing

        ' This client is used as is in passive mode. In active mode it is replaced by the socket
        ' accepted from the listener.
        tcp = New TcpClient
        tcp.SendTimeout = MsgTimeOut
        tcp.ReceiveTimeout = MsgTimeOut
        tcp.SendBufferSize = BufferLength_DT
        tcp.ReceiveBufferSize = BufferLength_DT

        Dim lstTcp As IPEndPoint, rmtTcp As IPEndPoint
        Dim strData As String, lngTime As Long

        If Me.ConnectMode = AwConnectMode.Active Then
            'Active Connection

            Dim hostname As String = Dns.GetHostName()
            ' The first IPv4 address of this host is announced to the server. If the host has no
            ' IPv4 address, localIP stays Nothing and the IPEndPoint constructor below throws.
            Dim addList() As IPAddress = Dns.GetHostAddresses(hostname)
            Dim localIP As IPAddress = Nothing

            For Each thisAddress As IPAddress In addList
                If thisAddress.AddressFamily = AddressFamily.InterNetwork Then
                    localIP = thisAddress
                    Exit For
                End If
            Next thisAddress
            ' Port 0 lets the operating system choose a free port, and LocalEndpoint then reports
            ' the port actually bound.
            lstTcp = New IPEndPoint(localIP, 0)

            Dim lstDT As New TcpListener(lstTcp)
            lstDT.Start()

            'Rückgabe der aktuellen IP und Portadresse
            rmtTcp = DirectCast(lstDT.LocalEndpoint, IPEndPoint)

            ' Six numbers are sent: four address bytes, then the port split into high and low
            ' byte. Port 5001 gives a low byte of 5001 Mod 256 = 137 and a high byte of (5001 -
            ' 137) \ 256 = 19.
            Dim PASVAdr(5) As Byte
            Array.Copy(rmtTcp.Address.GetAddressBytes, PASVAdr, 4)
            PASVAdr(5) = CByte(rmtTcp.Port Mod 256)
            PASVAdr(4) = CByte((rmtTcp.Port - PASVAdr(5)) \ 256)

            strData = String.Empty
            ' Each number gets a trailing comma resource, and the final comma is trimmed, giving a
            ' list like "a,b,c,d,19,137".
            For Each oktet As Byte In PASVAdr
                strData = strData & oktet.ToString & StringResources.aaf(322691415)
            Next oktet
            strData = strData.Trim(","c)

            ' The server must accept the announced address with the success prefix; otherwise the
            ' listener is stopped so its port is freed.
            blnResponse = Me.CMD_Send(StringResources.aaf(322691423) & strData, True)
            strResponse = Me.CMD_Reply()
            If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
                lstDT.Stop()
                Return Nothing
            End If

            'Befehl übertragen
            If AddOnCommand = String.Empty Then
                ' The transfer command must get the preliminary prefix, which means the server is
                ' about to open the data connection. This reply also leaves blnCanIssue False
                ' until the closing reply is read.
                blnResponse = Me.CMD_Send(Command, True)
            Else
                blnResponse = Me.CMD_Send(Command & StringResources.aaf(322693014) & AddOnCommand, True)
            End If
            strResponse = Me.CMD_Reply()
            If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322691427)) Then
                lstDT.Stop()
                Return Nothing
            End If

            'Daten empfangen
            lngTime = DateTime.Now.Ticks
            ' Polls for the incoming connection until MsgTimeOut runs out. With 5000 ms that is
            ' 5000 × 10,000 = 50,000,000 ticks, and each poll pumps UI messages.
            Do
                Dim cursorstate As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate
                If lstDT.Pending() Then Exit Do
                If MsgTimeOut * TimeSpan.TicksPerMillisecond < DateTime.Now.Ticks - lngTime Then Exit Do
            Loop

            ' A late connection that arrives after the wait loop ended is still accepted if it is
            ' pending at this check.
            If lstDT.Pending() Then
                tcp = lstDT.AcceptTcpClient
                lstDT.Stop()
            Else
                'No connection came: the final reply that follows the preliminary one is read.
                lstDT.Stop()
                Me.CMD_Reply()
                Return Nothing
            End If

        Else
            'Passive connection
            blnResponse = Me.CMD_Send(StringResources.aaf(322691435), True)
            ' The server answers with its own address and port, which must carry the success
            ' prefix before anything is parsed.
            strResponse = Me.CMD_Reply()
            If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322693022)) Then Return Nothing

            ' The matched text has its parentheses trimmed and is split on commas. Exactly six
            ' parts are required; anything else returns Nothing before the transfer command is
            ' sent.
            Dim Regexp As String = StringResources.aaf(322691454)
            Dim rgxPasv As Regex = New Regex(Regexp)
            Dim matEx As Match = rgxPasv.Match(strResponse)
            Dim strAdr As String = matEx.ToString.Trim("("c, ")"c)
            Dim aAdr() As String = strAdr.Split(","c)
            If aAdr.Length = 6 Then
                Dim strIPparse As String = aAdr(0) & StringResources.aaf(322692257) & aAdr(1) & StringResources.aaf(322692257) & aAdr(2) & StringResources.aaf(322692257) & aAdr(3)
                ' The port is the fifth number times 256 plus the sixth, so "…,19,137" gives 19 ×
                ' 256 + 137 = 5001. A non-numeric part throws here, outside the Try.
                Dim intPort As Integer = Integer.Parse(aAdr(4)) * 256 + Integer.Parse(aAdr(5))
                Try
                    tcp.Connect(strIPparse, intPort)
                Catch
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If

            'Send command via FTP
            If AddOnCommand = String.Empty Then
                ' The command is sent only after the data socket is connected. It must get the
                ' preliminary prefix, otherwise the socket is closed and Nothing is returned.
                blnResponse = Me.CMD_Send(Command, True)
            Else
                blnResponse = Me.CMD_Send(Command & StringResources.aaf(322693014) & AddOnCommand, True)
            End If
            strResponse = Me.CMD_Reply()
            If Not blnResponse OrElse Not strResponse.StartsWith(StringResources.aaf(322691427)) Then
                tcp.Close()
                Return Nothing
            End If

        End If

        'Protocol successful: send the Data
        Return tcp

    End Function

    Private Function StartTLS(ByVal TCP As TcpClient) As Stream
        'Ausgabestream für den Steuerkanal erzeugen
        Try
            ' With a security mode set, the socket stream is wrapped and authenticated against
            ' Host with no client certificates. Both modes request the same protocol. Any failure
            ' returns Nothing, which CMD_Send and CMD_Reply treat as a missing control stream.
            If Me.m_securityMode <> AwSecurityMode.None Then
                'Authentifiziertes Objekt erzeugen
                Dim authenticatedStream As SslStream =
                   New SslStream(TCP.GetStream(), False,
                    New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate), Nothing)

                Select Case Me.m_securityMode
                    Case AwSecurityMode.SSL
                        authenticatedStream.AuthenticateAsClient(Host, Nothing, SslProtocols.Tls12, False)
                    Case AwSecurityMode.TLS
                        authenticatedStream.AuthenticateAsClient(Host, Nothing, SslProtocols.Tls12, False)
                End Select
                Return authenticatedStream
            End If
            ' With no security mode the plain network stream is returned, so callers need not
            ' branch on the mode.
            Return TCP.GetStream
        Catch
            Return Nothing
        End Try
    End Function

    Private Function dataStream(ByVal TCP As TcpClient) As Stream
        'Ausgabestream für den Datenkanal erzeugen
        Try
            ' The data socket is wrapped only when a security mode is set and sslDataChannel is
            ' on. This matches the protection command CMD_Data sent for this transfer.
            If Me.m_securityMode <> AwSecurityMode.None AndAlso Me.sslDataChannel Then
                Dim authenticatedStream As SslStream =
                   New SslStream(TCP.GetStream(), False,
                    New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate), Nothing)

                Select Case Me.m_securityMode
                    Case AwSecurityMode.SSL
                        authenticatedStream.AuthenticateAsClient(Host, Nothing, SslProtocols.Tls12, False)
                    Case AwSecurityMode.TLS
                        authenticatedStream.AuthenticateAsClient(Host, Nothing, SslProtocols.Tls12, False)
                End Select
                Return authenticatedStream
            End If
            Return TCP.GetStream
        Catch
            'The server has accepted the transfer: the data socket is closed and its final reply read.
            TCP.Close()
            Me.CMD_Reply()
            Return Nothing
        End Try
    End Function

    Private Function ValidateServerCertificate(
          ByVal sender As Object, ByVal certificate As X509Certificate,
          ByVal chain As X509Chain, ByVal policyErrors As SslPolicyErrors) _
          As Boolean

        'Only accept certificates without validation errors.
        Return policyErrors = SslPolicyErrors.None

    End Function

    ''' <summary>
    ''' Every command goes through here. ReleaseCommand True allows one reconnect and resend after a
    ''' write error; the resend passes False, so it can fail but never reconnect again.
    ''' </summary>
    Private Function CMD_Send(ByVal Command As String, ByVal ReleaseCommand As Boolean) As Boolean
        Dim strCommand As String
        Dim blnResponse As Boolean = True
        ' The resource terminator appended here is the same one CMD_Reply waits for at the end of
        ' a reply.
        strCommand = Command & StringResources.aaf(322691459)

        If Me.strmPI Is Nothing Then Return False

        ' The flag is cleared before CMD_Autlogin runs. Its own CMD_Send therefore does not start
        ' another keep-alive, and a failed keep-alive also fails the command that triggered it.
        If KeepAliveDue Then
            KeepAliveDue = False
            If Not CMD_Autlogin() Then Return False
        End If

        ' Waits in 100 ms steps with no time limit until CMD_Reply has released the lock. Each
        ' CMD_Send must therefore be followed by a CMD_Reply, or the next command waits forever.
        Do Until blnCanIssue
            Dim cursorstate As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = cursorstate
            Thread.Sleep(100)
        Loop

        ' Taken before writing and given back only by CMD_Reply. No second command can start while
        ' a reply is still due.
        blnCanIssue = False

        Try
            Dim bytCommand() As Byte = Me.FtpEncoding.GetBytes(strCommand)
            Me.strmPI.Write(bytCommand, 0, bytCommand.Length)
            Me.strmPI.Flush()
            Dim strDisplay As String
            ' Commands beginning with the masked prefix are reported to CommandSent handlers as a
            ' fixed replacement text; the bytes actually sent are not changed.
            If strCommand.StartsWith(StringResources.aaf(322691464)) Then
                strDisplay = StringResources.aaf(322691487)
            Else
                strDisplay = strCommand
            End If
            Dim handler As LogHandler = m_commandSent
            If handler IsNot Nothing Then
                handler.Invoke(Me, New LogEventArgs(strDisplay))
            End If
        Catch
            ' A write error drops the connection, logs in again with the stored settings and
            ' resends the same command once. The reconnect resets the working directory and
            ' transfer type to whatever the fresh session uses.
            If ReleaseCommand Then
                'Verbindung zum Server schließen
                Me.Abort_Connection()
                'Verbindung zum Server aufbauen
                If Me.CMD_Connect() Then
                    blnResponse = Me.CMD_Send(Command, False)
                Else
                    blnResponse = False
                End If
            Else
                blnResponse = False
            End If
        End Try

        Return blnResponse

    End Function

    Private Function CMD_Reply() As String
        'Antwort auswerten
        If Me.strmPI Is Nothing Then Return String.Empty

        Dim strdata As String = String.Empty
        Dim bData(Me.BufferLength_PI - 1) As Byte
        Dim cursorstate As Cursor
        Dim RCount As Integer
        Dim strCode As String

        Try
            Do
                'Read from the server.
                cursorstate = Cursor.Current
                Application.DoEvents()
                Cursor.Current = cursorstate

                ' Blocks until data arrives or the receive timeout set from MsgTimeOut expires. A
                ' timeout throws, and the Catch turns it into an empty reply.
                RCount = Me.strmPI.Read(bData, 0, bData.Length)

                'Abort here if the server returned nothing (disconnected)
                If RCount <= 0 Then Exit Do

                'Convert data to a string and check for completeness
                strdata &= Me.FtpEncoding.GetString(bData, 0, RCount)

                ' A reply is only judged once the buffer ends with the line terminator, so a reply
                ' split over several reads is put together first.
                If strdata.EndsWith(StringResources.aaf(322691459)) Then
                    ' The first three characters are taken as the reply code. A shorter complete
                    ' reply makes Substring throw, which also ends in an empty reply.
                    strCode = strdata.Substring(0, 3)
                    If strdata.StartsWith(strCode & StringResources.aaf(322693014)) Then
                        'Single-line reply is complete.
                        Exit Do
                    ElseIf strdata.StartsWith(strCode & StringResources.aaf(322691363)) Then
                        'Multi-line reply: keep reading until its last line has arrived.
                        If 0 < strdata.IndexOf(StringResources.aaf(322691459) & strCode & StringResources.aaf(322693014)) Then Exit Do
                    Else
                        'This response has nothing to do with the command sent
                        strdata = String.Empty
                        Exit Do
                    End If
                End If
            Loop
        Catch
            strdata = String.Empty
        End Try

        Dim handler As LogHandler = m_responseReceived
        If handler IsNot Nothing Then
            handler.Invoke(Me, New LogEventArgs(strdata))
        End If

        ' A reply with the preliminary prefix keeps the command lock. The next CMD_Reply call, the
        ' one for the closing reply after the data transfer, releases it. An empty reply releases
        ' the lock.
        If strdata.StartsWith(StringResources.aaf(322691427)) Then
            blnCanIssue = False
        Else
            blnCanIssue = True
        End If

        Return strdata

    End Function

    ''' <summary>
    ''' Runs on the background thread started by Connect and never sends anything itself. Once the
    ''' session has been idle with Normal status for the interval, it sets KeepAliveDue, and the
    ''' next CMD_Send performs the keep-alive.
    ''' </summary>
    Private Sub KeepAliveWork()
        'Keep Alive Timer
        Do While KeepAliveRunning
            If Me.m_keepAliveEnabled Then
                If Me.m_Status = GuardResult.Normal Then
                    Dim tick As Long = Now.Ticks
                    Dim tock As Long
                    Dim timeout As Long
                    ' With the default 10000 ms this wait lasts about 100 steps of 100 ms. The
                    ' interval is read on each step, and only KeepAliveRunning can end the wait
                    ' early.
                    Do While KeepAliveRunning
                        Thread.Sleep(100)
                        tock = Now.Ticks
                        timeout = m_keepAliveInterval * TimeSpan.TicksPerMillisecond
                        If timeout < (tock - tick) Then Exit Do
                    Loop
                    ' The status is checked again after the wait, so an operation that started
                    ' during the interval cancels the keep-alive.
                    If Me.m_Status = GuardResult.Normal Then
                        KeepAliveDue = True
                    Else
                        KeepAliveDue = False
                    End If
                Else
                    KeepAliveDue = False
                End If
            Else
                KeepAliveDue = False
            End If
            Thread.Sleep(100)
        Loop
        KeepAliveDue = False
    End Sub

    ''' <summary>
    ''' Sends the keep-alive command and ignores whether the send worked. Any reply without the
    ''' success prefix, including an empty one from a broken stream, leads to a full reconnect
    ''' through CMD_Connect, whose result is returned.
    ''' </summary>
    Private Function CMD_Autlogin() As Boolean
        'Automatischer Relogin
        Dim strResponse As String
        Dim blnResponse As Boolean = True

        CMD_Send(StringResources.aaf(322691498), True)
        strResponse = CMD_Reply()
        If Not strResponse.StartsWith(StringResources.aaf(322693022)) Then
            blnResponse = CMD_Connect()
        End If

        Return blnResponse

    End Function

    ''' <summary>
    ''' Handlers run synchronously on the thread that called the public method, both when the status
    ''' becomes Busy and when it returns to Normal.
    ''' </summary>
    Private Sub SetStatus(ByVal Value As GuardResult)
        'Status aktualisieren
        m_Status = Value
        Dim handler As EventHandler = m_statusChanged
        If handler IsNot Nothing Then
            handler.Invoke(Me, New EventArgs())
        End If
    End Sub

    Private Function GetWinDate(ByVal strDate As String) As DateTime
        Dim sysInfo As CultureInfo
        Dim dtReturn As DateTime = DateTime.MinValue

        sysInfo = Thread.CurrentThread.CurrentCulture
        ' The thread culture is switched to the resource culture only for DateTime.Parse. Because
        ' parse errors are caught, the restore below always runs.
        Thread.CurrentThread.CurrentCulture = New CultureInfo(StringResources.aaf(322691505))

        Try
            dtReturn = DateTime.Parse(strDate)
        Catch
        End Try
        ' A date that cannot be parsed leaves DateTime.MinValue, which listing entries then carry
        ' as their date.
        Thread.CurrentThread.CurrentCulture = sysInfo

        Return dtReturn

    End Function

    ''' <summary>
    ''' Builds a date from the three listing fields. The third field is either a year or a time of
    ''' day, and any parse error gives DateTime.MinValue.
    ''' </summary>
    Private Function GetUnixDate(ByVal stcMonth As String, ByVal stcDay As String, ByVal stcYear As String) As DateTime
        Dim intDay As Integer, intHour As Integer, intMinute As Integer, intMonth As Integer
        Dim dtReturn As DateTime = DateTime.MinValue

        Try
            Dim intYear As Integer
            ' Month and day are parsed together with the invariant culture, so month names are
            ' read the same way whatever the thread culture.
            Dim dtTemp As DateTime = DateTime.Parse(stcMonth & StringResources.aaf(322693014) & stcDay, CultureInfo.InvariantCulture)
            intMonth = dtTemp.Month
            intDay = dtTemp.Day

            ' A third field without a colon is a year, and the date gets no time of day.
            If stcYear.IndexOf(":"c) = -1 Then
                intYear = Integer.Parse(stcYear)
                dtReturn = New DateTime(intYear, intMonth, intDay)
            Else
                ' A third field with a colon is a time of day, and the year is taken from the
                ' local clock.
                Dim currentTime As DateTime = DateTime.Now
                intYear = currentTime.Year

                intHour = Integer.Parse(stcYear.Split(":"c)(0))
                intMinute = Integer.Parse(stcYear.Split(":"c)(1))
                dtReturn = New DateTime(intYear, intMonth, intDay, intHour, intMinute, 0)
                ' A time-stamped entry must not lie in the future. An entry for a month later than
                ' the current one is therefore moved back one year.
                If DateTime.Compare(DateTime.Now, dtReturn) < 0 Then
                    dtReturn = dtReturn.AddYears(-1)
                End If
            End If

        Catch
        End Try

        Return dtReturn

    End Function

    ''' <summary>
    ''' Both paths are resolved to full paths, so names with parent-directory segments are judged by
    ''' where they actually end up.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal baseDir As String, ByVal candidate As String) As Boolean
        Try
            ' A trailing separator is added to the base, so a base folder "dl" does not count as
            ' containing "dl2\x".
            Dim basePath As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim fullPath As String = Path.GetFullPath(candidate)
            ' The candidate must be strictly longer than the base, so the base folder itself is
            ' rejected. Comparison ignores case, and any path error returns False.
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) AndAlso fullPath.Length > basePath.Length
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matching is exact and case-sensitive against ASCIITypes. An extension of ".TXT" becomes
    ''' "TXT" and matches an entry "TXT" but not "txt".
    ''' </summary>
    Private Function IsAscii_Extension(ByVal strPart As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim str As String

        ' Spaces and dots are trimmed from both ends, so entries in ASCIITypes are written without
        ' the leading dot.
        strPart = strPart.Trim(" "c, "."c)

        If Not ASCIITypes Is Nothing Then
            For Each str In ASCIITypes
                If str = strPart Then
                    blnReturn = True
                    Exit For
                End If
            Next str
        End If

        Return blnReturn

    End Function

    ''' <summary>
    ''' Counts files and bytes of a local folder, adding subfolders recursively when asked. A folder
    ''' that does not exist gives zero for both.
    ''' </summary>
    Private Function LocalFolder_Status(ByVal itm As DirectoryInfo, ByVal IncludingSubDirectories As Boolean) As DirectorySize
        Dim itmReturn As DirectorySize

        'Set default struct
        itmReturn = New DirectorySize()
        itmReturn.FileCount = 0
        itmReturn.TotalBytes = 0

        If itm.Exists Then
            ' Files directly in this folder are counted here and their sizes added in the loop
            ' below. Subfolder totals are added on top, so each file is counted once.
            itmReturn.FileCount += itm.GetFiles().Length
            Dim fldStatus As DirectorySize
            For Each fiitm As FileInfo In itm.GetFiles
                itmReturn.TotalBytes += fiitm.Length
            Next fiitm

            If IncludingSubDirectories Then
                For Each di As DirectoryInfo In itm.GetDirectories
                    fldStatus = LocalFolder_Status(di, True)
                    itmReturn.FileCount += fldStatus.FileCount
                    itmReturn.TotalBytes += fldStatus.TotalBytes
                Next di
            End If
        End If

        Return itmReturn

    End Function

#End Region

End Class

#End Region
