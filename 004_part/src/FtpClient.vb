' Runs an FTP session over one TCP control connection plus a separate data connection for each
' listing or transfer. Each public method sets State to Busy, calls a private counterpart, then
' sets State back to Idle, raising StateChanged both times. Every command goes through SendCommand
' followed by GetResponse, and the two share mbCommandReady, so no command is written while a
' final reply is still due. Item kinds, folder statistics, deletes and directory transfers all
' fetch a listing through OpenDataConnection and parse it in GetItemsInternal. Uploads and
' downloads copy chunks between a data socket and a stream, raising progress events and checking a
' cancel flag. A background thread started by Connect only marks a keep-alive as due, and the next
' SendCommand sends it.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Imports Telsano.Ftp

''' <summary>
''' Holds a single control connection in mtcClient and mnsStream, which every private method reads
''' and writes directly without locking, so the server sees calls one after another from the
''' caller's thread, and that thread pumps window messages during every wait. The keep-alive thread
''' reads only the keep-alive settings, meState and mbStayAlive, and writes only mbKeepAliveDue.
''' </summary>
Public NotInheritable Class FtpClient

    ''' <summary>
    ''' With these defaults Host is empty, so Connect returns False until a host is set. Data
    ''' connections start in passive mode, and the timeout starts at 5000 ms.
    ''' </summary>
    Public Sub New()
        msServer = String.Empty
        msUser = String.Empty
        msPassword = String.Empty
        miPort = 21
        mintConnectMode = AwConnectMode.Passive
        miTimeout = 5000
    End Sub

#Region "Verwaltungs-Variablen"
    'Verwendete IP, bzw. Domain
    Private msServer As String
    ''' <summary>
    ''' Read only by ConnectInternal, which refuses an empty value, so a change takes effect at the
    ''' next connect or automatic reconnect.
    ''' </summary>
    Public Property Host() As String
        Get
            Return Me.msServer
        End Get
        Set(value As String)
            Me.msServer = value
        End Set
    End Property

    'Connection Username
    Private msUser As String
    Public Property UserName() As String
        Get
            Return Me.msUser
        End Get
        Set(value As String)
            Me.msUser = value
        End Set
    End Property

    'Connection Password
    Private msPassword As String
    Public Property Password() As String
        Get
            Return Me.msPassword
        End Get
        Set(value As String)
            Me.msPassword = value
        End Set
    End Property

    'Connection Port
    Private miPort As Integer
    ''' <summary>
    ''' Used only when the control connection is opened; data connection ports come from the
    ''' server's reply or from the local listener.
    ''' </summary>
    Public Property Port() As Integer
        Get
            Return Me.miPort
        End Get
        Set(value As Integer)
            Me.miPort = value
        End Set
    End Property

    'Connection Mode
    Private mintConnectMode As AwConnectMode
    ''' <summary>
    ''' Read each time OpenDataConnection runs, so a change applies to the next listing or transfer
    ''' without reconnecting.
    ''' </summary>
    Public Property ConnectMode() As AwConnectMode
        Get
            Return Me.mintConnectMode
        End Get
        Set(value As AwConnectMode)
            Me.mintConnectMode = value
        End Set
    End Property

    'Connect Timeout in Milliseconds
    Private miTimeout As Integer
    ''' <summary>
    ''' Milliseconds. It reaches the control socket only when connecting, but it is applied to every
    ''' new data socket and to the active-mode wait for the server's incoming connection; for
    ''' example, 5000 ms becomes 50,000,000 ticks in that wait.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return Me.miTimeout
        End Get
        Set(value As Integer)
            Me.miTimeout = value
        End Set
    End Property

    'TCP Client for Connection
    Private mtcClient As TcpClient
    'Network Stream for Connection
    Private mnsStream As Stream

    'Send and Receive Buffer 
    Private miBufferSize As Integer = 10240

    'Chunk Size for Up- and Download
    Private miChunkSize As Integer = 102400

    'Connection Encoding
    Private mEncoding As Encoding = Encoding.Default

    'file extensions transferred in ascii mode
    Private mafExtensions() As String
    ''' <summary>
    ''' Entries are compared by exact, case-sensitive equality with the extension after its dots and
    ''' spaces are trimmed, so entries are written without a dot: "txt" matches "report.txt", while
    ''' ".txt" or "TXT" never match. When nothing is set, Auto mode always chooses binary.
    ''' </summary>
    Public Property AsciiExtensions() As String()
        Get
            Return Me.mafExtensions
        End Get
        Set(value As String())
            Me.mafExtensions = value
        End Set
    End Property

    'Connection Status
    Private mbIsConnected As Boolean
    ''' <summary>
    ''' Becomes True only after ConnectInternal has finished the whole login. It is cleared whenever
    ''' the sockets are closed, including the close inside SendCommand's retry before it logs in
    ''' again.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean
        Get
            Return Me.mbIsConnected
        End Get
    End Property

    'Is AutoKeepAlive Active
    Private mbAutoKeepAlive As Boolean = True
    ''' <summary>
    ''' Read by KeepAliveLoop on every pass; turning it off clears a pending keep-alive flag on the
    ''' loop's next pass, which may first finish an interval wait already running.
    ''' </summary>
    Public Property KeepAliveEnabled() As Boolean
        Get
            Return Me.mbAutoKeepAlive
        End Get
        Set(value As Boolean)
            Me.mbAutoKeepAlive = value
        End Set
    End Property

    'Interval between two keepalive message
    Private miAutoKeepAliveTimeout As Integer = 10000
    ''' <summary>
    ''' Milliseconds of idle time before a keep-alive is marked due; the default 10000 becomes
    ''' 100,000,000 ticks in KeepAliveLoop's comparison.
    ''' </summary>
    Public Property KeepAliveInterval() As Integer
        Get
            Return Me.miAutoKeepAliveTimeout
        End Get
        Set(value As Integer)
            Me.miAutoKeepAliveTimeout = value
        End Set
    End Property

    'multithread stay alive if last reactivation date too old
    Private mbKeepAliveDue As Boolean

    'the next command may be sent
    Private mbCommandReady As Boolean = True

    'running transfer has to be cancelled
    Private mbCancelTransfer As Boolean

    'current working state
    Private meState As FtpState = FtpState.Idle
    ''' <summary>
    ''' Changed only through SetState, and polled from the keep-alive thread without any lock.
    ''' </summary>
    Public ReadOnly Property State() As FtpState
        Get
            Return Me.meState
        End Get
    End Property

    'StayAlive thread
    Private mthKeepAlive As Thread

    'is StayAlive Active True/False
    Private mbStayAlive As Boolean

#End Region

#Region "Events"
    ''' <summary>
    ''' Raised after each command is written. Lines that start with one resource prefix are logged
    ''' as a fixed resource text instead of their content.
    ''' </summary>
    Public Event CommandSent As MessageEventHandler
    ''' <summary>
    ''' Raised after every read, including when the reply is empty because of a timeout, a closed
    ''' stream or an unexpected format.
    ''' </summary>
    Public Event ResponseReceived As MessageEventHandler
    ''' <summary>
    ''' Raised on every SetState call, so each public method raises it at least twice, even when the
    ''' state value does not change.
    ''' </summary>
    Public Event StateChanged As EventHandler
    ''' <summary>
    ''' Raised once before the first chunk with zero bytes done, then after every chunk including
    ''' the final read of zero bytes, so handlers see the last totals twice. Handlers run on the
    ''' caller's thread and may call CancelTransfer.
    ''' </summary>
    Public Event TransferProgress As TransferProgressEventHandler
#End Region

#Region "API"

    'Verbindung zum FTP-Server mit übergebenen Parametern herstellen
    Public Function Connect() As Boolean
        ' The state returns to Idle before the keep-alive thread starts, so that thread's first
        ' check already sees the client idle.
        SetState(FtpState.Busy)
        Dim anResult As Boolean = ConnectInternal()
        SetState(FtpState.Idle)
        If anResult Then
            ' A background thread, so it does not keep the process running; it loops until
            ' Disconnect or ForceDisconnect clears mbStayAlive.
            mthKeepAlive = New Thread(AddressOf KeepAliveLoop)
            mthKeepAlive.IsBackground = True
            mbStayAlive = True
            mthKeepAlive.Start()
        End If
        Return anResult
    End Function

    'Connection zu FTP-Server beenden
    Public Function Disconnect() As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = DisconnectInternal()
        SetState(FtpState.Idle)
        ' Clearing mbStayAlive ends KeepAliveLoop at its next check, roughly one 100 ms sleep
        ' later; the thread is not joined.
        If mthKeepAlive IsNot Nothing Then
            mbStayAlive = False
        End If
        Return anResult
    End Function

    'close connection without sending quit command
    Public Sub ForceDisconnect()
        SetState(FtpState.Busy)
        CloseConnection()
        SetState(FtpState.Idle)
        If mthKeepAlive IsNot Nothing Then
            mbStayAlive = False
        End If
    End Sub

    Public Function GetCurrentDirectory() As String
        SetState(FtpState.Busy)
        Dim anResult As String = GetCurrentDirectoryInternal()
        SetState(FtpState.Idle)
        Return anResult
    End Function

    'change to a specific directory
    Public Function ChangeDirectory(ByVal aPath As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = ChangeDirectoryInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    'send ping
    Public Function Ping() As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = PingInternal()
        SetState(FtpState.Idle)
        Return anResult
    End Function

    Public Function MakeDirectory(ByVal aPath As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = MakeDirectoryInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    Public Function DeleteFile(ByVal aPath As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = DeleteFileInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    'delete directory
    Public Function DeleteDirectory(ByVal aPath As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = DeleteDirectoryInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    'rename a file or directory
    Public Function Rename(ByVal aSource As String, ByVal aDestination As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = RenameInternal(aSource, aDestination)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    Public Function SetTransferType(ByVal aType As DataType) As Boolean
        SetState(FtpState.Busy)
        Dim anResult As Boolean = SetTransferTypeInternal(aType)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    Public Function GetListing(ByVal aPath As String) As String
        SetState(FtpState.Busy)
        Dim anResult As String = GetListingInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Rejects the upload without sending data when the remote path lists as a directory. The
    ''' transfer name and file name are the last segment after '/', so "in/data/a.bin" gives
    ''' "a.bin". Progress reports file 0 of 1, with the array length as both the file size and the
    ''' total size.
    ''' </summary>
    Public Function UploadBytes(ByVal aData As Byte(), ByVal aRemotePath As String, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anName As String
        Dim anResult As TransferResult = TransferResult.Failed
        SetState(FtpState.Busy)
        If GetItemKindInternal(aRemotePath) = ItemKind.Directory Then
            SetState(FtpState.Idle)
            Return TransferResult.Failed
        End If
        Dim anParts As String() = aRemotePath.Split("/"c)
        anName = anParts(anParts.Length - 1)
        ' Any exception, including one thrown inside UploadStream, leaves the result as Failed.
        Try
            Using anStream As New MemoryStream(aData)
                anResult = UploadStream(anStream, anName, String.Empty, aRemotePath, anName, 0, 1, CLng(aData.Length), CLng(aData.Length), 0L, aMode, aNotify)
                anStream.Close()
            End Using
        Catch ex As Exception
        End Try
        ' Cleared so that a cancel requested during this call does not stop the next transfer.
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Applies the same remote check as UploadBytes, but reads from a local file opened read-only;
    ''' a missing or locked file throws inside the Try and yields Failed.
    ''' </summary>
    Public Function UploadFile(ByVal aLocalPath As String, ByVal aRemotePath As String, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anInfo As FileInfo
        Dim anResult As TransferResult = TransferResult.Failed
        SetState(FtpState.Busy)
        If GetItemKindInternal(aRemotePath) = ItemKind.Directory Then
            SetState(FtpState.Idle)
            Return TransferResult.Failed
        End If
        anInfo = New FileInfo(aLocalPath)
        Try
            Using anStream As New FileStream(aLocalPath, FileMode.Open, FileAccess.Read)
                anResult = UploadStream(anStream, anInfo.Name, aLocalPath, aRemotePath, anInfo.Name, 0, 1, anInfo.Length, anInfo.Length, 0L, aMode, aNotify)
                anStream.Close()
            End Using
        Catch ex As Exception
        End Try
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Fails when the remote path lists as a file. Local counts and sizes are gathered first so
    ''' progress events can show totals for the whole tree. anIndex and anTransferred are passed by
    ''' reference, and every nested call advances them.
    ''' </summary>
    Public Function UploadDirectory(ByVal aLocalPath As String, ByVal aRemotePath As String, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean, ByVal aRecursive As Boolean) As TransferResult
        SetState(FtpState.Busy)
        If GetItemKindInternal(aRemotePath) = ItemKind.File Then
            SetState(FtpState.Idle)
            Return TransferResult.Failed
        End If
        Dim anIndex As Integer
        Dim anDirectory As New DirectoryInfo(aLocalPath)
        Dim anStats As FolderStats = GetLocalFolderStats(anDirectory, aRecursive)
        anIndex = 0
        Dim anResult As TransferResult
        Dim anTransferred As Long = 0L
        anResult = UploadDirectoryInternal(anDirectory.Name, aLocalPath, aRemotePath, anIndex, anStats.FileCount, anStats.TotalSize, anTransferred, aMode, aNotify, aRecursive)
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' aData receives whatever the memory stream holds after DownloadStream returns, so a failed or
    ''' cancelled transfer can still hand back a partial array; only an exception sets it to
    ''' Nothing. With aNotify, the size comes from a listing of the remote path, which for a file
    ''' contains just that file.
    ''' </summary>
    Public Function DownloadBytes(ByVal aRemotePath As String, <Out()> ByRef aData As Byte(), ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anName As String
        Dim anResult As TransferResult = TransferResult.Failed
        SetState(FtpState.Busy)
        Dim anParts As String() = aRemotePath.Split("/"c)
        anName = anParts(anParts.Length - 1)
        Try
            Using anStream As New MemoryStream()
                If aNotify Then
                    Dim anStats As FolderStats = GetRemoteFolderStats(aRemotePath, False)
                    anResult = DownloadStream(anStream, anName, aRemotePath, String.Empty, anName, 0, 1, anStats.TotalSize, anStats.TotalSize, 0L, aMode, True)
                Else
                    anResult = DownloadStream(anStream, anName, aRemotePath, String.Empty, anName, 0, 1, 0L, 0L, 0L, aMode, False)
                End If
                aData = anStream.ToArray()
                anStream.Close()
            End Using
        Catch ex As Exception
            aData = Nothing
        End Try
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Fails when the local path is an existing folder, creates any missing parent folders, and
    ''' opens the target with FileMode.Create, which empties an existing file before the first byte
    ''' arrives. Creating the parent folder happens outside the Try, so its exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function DownloadFile(ByVal aRemotePath As String, ByVal aLocalPath As String, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anDirectory, anName As String
        Dim anResult As TransferResult = TransferResult.Failed
        SetState(FtpState.Busy)
        If Directory.Exists(aLocalPath) Then
            SetState(FtpState.Idle)
            Return TransferResult.Failed
        End If
        Dim anParts As String() = aRemotePath.Split("/"c)
        anName = anParts(anParts.Length - 1)
        ' Path.GetDirectoryName returns Nothing for a root path, and in that case no folder is
        ' created.
        anDirectory = Path.GetDirectoryName(aLocalPath)
        If anDirectory IsNot Nothing AndAlso Not Directory.Exists(anDirectory) Then
            Directory.CreateDirectory(anDirectory)
        End If
        Try
            Using anStream As New FileStream(aLocalPath, FileMode.Create, FileAccess.Write)
                If aNotify Then
                    Dim anStats As FolderStats = GetRemoteFolderStats(aRemotePath, False)
                    anResult = DownloadStream(anStream, anName, aRemotePath, aLocalPath, anName, 0, 1, anStats.TotalSize, anStats.TotalSize, 0L, aMode, True)
                Else
                    anResult = DownloadStream(anStream, anName, aRemotePath, aLocalPath, anName, 0, 1, 0L, 0L, 0L, aMode, False)
                End If
                anStream.Close()
            End Using
        Catch ex As Exception
        End Try
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Fails when the local path is an existing file. Remote statistics cover subfolders only when
    ''' aRecursive, matching what DownloadDirectoryInternal visits. The transfer name is the last
    ''' path segment, so "/pub/docs" gives "docs".
    ''' </summary>
    Public Function DownloadDirectory(ByVal aRemotePath As String, ByVal aLocalPath As String, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean, ByVal aRecursive As Boolean) As TransferResult
        SetState(FtpState.Busy)
        If File.Exists(aLocalPath) Then
            SetState(FtpState.Idle)
            Return TransferResult.Failed
        End If
        Dim anIndex As Integer
        Dim anName As String
        Dim anStats As FolderStats = GetRemoteFolderStats(aRemotePath, aRecursive)
        Dim anResult As TransferResult
        Dim anTransferred As Long
        Dim anParts As String() = aRemotePath.Split("/"c)
        anName = anParts(anParts.Length - 1)
        anIndex = 0
        anTransferred = 0L
        anResult = DownloadDirectoryInternal(anName, aRemotePath, aLocalPath, anIndex, anStats.FileCount, anStats.TotalSize, anTransferred, aMode, aNotify, aRecursive)
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Only sets a flag. Transfer loops test it before each chunk and each file, and
    ''' GetRemoteFolderStats tests it before each item, so a read or write already in progress
    ''' finishes first. Because the waits pump messages, a UI handler or a TransferProgress handler
    ''' can call this mid-transfer; the public transfer methods clear the flag when they return.
    ''' </summary>
    Public Sub CancelTransfer()
        mbCancelTransfer = True
    End Sub

    Public Function GetItemAttribute(ByVal aPath As String, ByVal aSymbolic As Boolean) As String
        SetState(FtpState.Busy)
        Dim anResult As String = GetItemAttributeInternal(aPath, aSymbolic)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Unlike the other commands, this one has no private counterpart. The command is built from
    ''' two resource strings around the permission text and the path, and only a reply with the
    ''' prefix the code treats as success counts.
    ''' </summary>
    Public Function ChangePermissions(ByVal aPath As String, ByVal aPermissions As String) As Boolean
        SetState(FtpState.Busy)
        Dim anResponse As String
        Dim anResult As Boolean = SendCommand(ResourceStrings.GetString(-428423190) & aPermissions & ResourceStrings.GetString(-428423172) & aPath, True)
        anResponse = GetResponse()
        If Not anResult OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = False
        End If
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' The cancel flag is cleared here too, so a flag set while listing does not carry over into
    ''' the next transfer.
    ''' </summary>
    Public Function GetItems(ByVal aPath As String, ByVal aIncludeCurrent As Boolean, ByVal aIncludeParent As Boolean, ByVal aIncludeDirectories As Boolean, ByVal aIncludeFiles As Boolean) As RemoteItem()
        SetState(FtpState.Busy)
        Dim anResult As RemoteItem() = GetItemsInternal(aPath, aIncludeCurrent, aIncludeParent, aIncludeDirectories, aIncludeFiles)
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Clears the cancel flag because the statistics walk stops early when the flag is set,
    ''' returning partial counts.
    ''' </summary>
    Public Function GetFolderStats(ByVal aPath As String, ByVal aRecursive As Boolean) As FolderStats
        SetState(FtpState.Busy)
        Dim anResult As FolderStats = GetRemoteFolderStats(aPath, aRecursive)
        mbCancelTransfer = False
        SetState(FtpState.Idle)
        Return anResult
    End Function

    ''' <summary>
    ''' Costs a full directory listing over a data connection; GetItemKindInternal decides the kind
    ''' from that listing.
    ''' </summary>
    Public Function GetItemKind(ByVal aPath As String) As ItemKind
        SetState(FtpState.Busy)
        Dim anResult As ItemKind = GetItemKindInternal(aPath)
        SetState(FtpState.Idle)
        Return anResult
    End Function

    Public Function GetSystemType() As String
        SetState(FtpState.Busy)
        Dim anResult As String = GetSystemTypeInternal()
        SetState(FtpState.Idle)
        Return anResult
    End Function

#End Region

#Region "Intern"

    ''' <summary>
    ''' Also called for automatic reconnects from SendCommand and KeepAlive, so it reuses the stored
    ''' host, port and credentials and never starts the keep-alive thread. The steps run in order:
    ''' socket, greeting, user name, then an optional password. A failure at any step goes through
    ''' DisconnectInternal and returns False.
    ''' </summary>
    Private Function ConnectInternal() As Boolean
        'Does IPAdress/Hostname exist
        If Me.msServer = String.Empty Then
            Return False
        End If

        'ready to send the first command
        mbCommandReady = True

        'create a new connection client; one still open from before is closed, not left behind
        If Me.mtcClient IsNot Nothing Then Me.mtcClient.Close()
        Me.mtcClient = New TcpClient()
        ' These timeouts govern blocking reads and writes on the control stream, so GetResponse
        ' gives up and returns an empty string after miTimeout ms without data.
        Me.mtcClient.SendTimeout = Me.miTimeout
        Me.mtcClient.ReceiveTimeout = Me.miTimeout
        Me.mtcClient.SendBufferSize = miBufferSize
        Me.mtcClient.ReceiveBufferSize = miBufferSize

        Dim anResponse As String

        Try
            'establish TCP connection
            Me.mtcClient.Connect(Me.msServer, Me.miPort)

            'Netzwerkstream zuweisen
            Me.mnsStream = Me.mtcClient.GetStream()

            'get server response
            anResponse = GetResponse()

            ' The greeting must begin with the prefix the code treats as success; any other text,
            ' including an empty reply after a timeout, ends the attempt.
            If Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
                DisconnectInternal()
                Return False
            End If
        Catch ex As Exception
            'got an error, disconnect from server
            DisconnectInternal()
            Return False
        End Try

        'username senden und prüfen
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428423284) & Me.msUser, True)
        anResponse = GetResponse()

        ' Two reply prefixes are accepted after the user name: the success prefix ends the login
        ' there, and the second one leads to the password step. Any other reply ends the attempt.
        If Not anSent OrElse (Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) AndAlso Not anResponse.StartsWith(ResourceStrings.GetString(-428423272))) Then
            DisconnectInternal()
            Return False
        End If

        'password only required when the server asks for it
        If anResponse.StartsWith(ResourceStrings.GetString(-428423272)) Then
            'sende Passwort und prüfen
            anSent = SendCommand(ResourceStrings.GetString(-428423264) & Me.msPassword, True)
            anResponse = GetResponse()

            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
                DisconnectInternal()
                Return False
            End If
        End If

        'set connect status and return the result
        Me.mbIsConnected = True
        Return True
    End Function

    Private Function DisconnectInternal() As Boolean
        Dim anText As String
        Dim anResult As Boolean = True

        ' The quit reply decides the result, but the sockets are closed in any case. Without an
        ' open connection SendCommand fails and closing the missing client throws, so the result
        ' is False.
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428423252), True)
        anText = GetResponse()

        If Not anSent OrElse Not anText.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = False
        End If

        'close all connection stuff
        Try
            'close till all streams are closed
            If Me.mnsStream IsNot Nothing Then Me.mnsStream.Close()
            'close client
            Me.mtcClient.Close()
        Catch ex As Exception
            anResult = False
        Finally
            ' Cleared in Finally, so SendCommand and GetResponse see no stream and a later Connect
            ' builds fresh objects, even when closing threw.
            Me.mnsStream = Nothing
            Me.mtcClient = Nothing
            'Force login again
            Me.mbIsConnected = False
        End Try

        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return anResult
    End Function

    'Connection Close
    Private Sub CloseConnection()
        'close connection without sending quit command
        Try
            'close till all streams are closed
            If Me.mnsStream IsNot Nothing Then Me.mnsStream.Close()
            'close client
            Me.mtcClient.Close()
        Catch ex As Exception
        Finally
            Me.mnsStream = Nothing
            Me.mtcClient = Nothing
            'Force login again
            Me.mbIsConnected = False
        End Try

        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' The reply is matched against a resource pattern, and the first match has surrounding double
    ''' quotes trimmed. A reply with no match gives an empty string, because a failed Match converts
    ''' to empty text.
    ''' </summary>
    Private Function GetCurrentDirectoryInternal() As String
        Dim anResponse, anResult As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428423239), True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = String.Empty
        Else
            Dim anRegex As Regex
            Dim anMatch As Match
            Dim anPattern As String = ResourceStrings.GetString(-428424125)
            anRegex = New Regex(anPattern)
            anMatch = anRegex.Match(anResponse)
            anResult = anMatch.ToString().Trim(""""c)
        End If
        Return anResult
    End Function

    Private Function ChangeDirectoryInternal(ByVal aPath As String) As Boolean
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428424113) & aPath, True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return False
        End If
        Return True
    End Function

    Private Function PingInternal() As Boolean
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428424104), True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' First tries to create the whole path with one command. If the server rejects it, the path is
    ''' walked segment by segment and each prefix is checked with a listing: existing folders are
    ''' skipped, a file aborts with False, and a missing folder is created. For "a/b/c" where only
    ''' "a" exists, it checks "a", then creates "a" plus separator plus "b", then the same with "c".
    ''' The result is True once every segment is present.
    ''' </summary>
    Private Function MakeDirectoryInternal(ByVal aPath As String) As Boolean
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428424091) & aPath, True)
        anResponse = GetResponse()
        ' A send failure returns at once; a rejected reply falls through to the segment walk.
        If Not anSent Then
            Return False
        End If
        If Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Dim anParts As String() = aPath.Split("/"c)
            Dim anCurrent As String = String.Empty
            For Each anPart As String In anParts
                anCurrent &= anPart
                ' Empty segments, from a leading or doubled '/', are not checked but still add the
                ' separator further down, so the rebuilt path keeps a leading separator.
                If anPart <> String.Empty Then
                    Select Case GetItemKindInternal(anCurrent)
                        Case ItemKind.Directory
                        Case ItemKind.File
                            Return False
                        Case ItemKind.NotFound
                            anSent = SendCommand(ResourceStrings.GetString(-428424091) & anCurrent, True)
                            anResponse = GetResponse()
                            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
                                Return False
                            End If
                    End Select
                End If
                anCurrent &= ResourceStrings.GetString(-428424082)
            Next
        End If
        Return True
    End Function

    Private Function DeleteFileInternal(ByVal aPath As String) As Boolean
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428424074) & aPath, True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes depth first: this folder's files, then each subfolder recursively, then the folder
    ''' itself. A failed step only sets the result to False, so as much as possible is removed and
    ''' the final folder command still runs. Listings exclude the current and parent entries, so the
    ''' recursion never revisits a folder.
    ''' </summary>
    Private Function DeleteDirectoryInternal(ByVal aPath As String) As Boolean
        Dim anDirectories, anFiles As RemoteItem()
        Dim anResponse As String
        Dim anResult As Boolean = True
        anFiles = GetItemsInternal(aPath, False, False, False, True)
        Dim anSuccess As Boolean
        For Each anFile As RemoteItem In anFiles
            ' Saves the cursor, lets pending window messages run, then restores the cursor because
            ' message handling may change it. The same three steps appear in every long loop of
            ' this class.
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            anSuccess = DeleteFileInternal(aPath & ResourceStrings.GetString(-428424082) & anFile.Name)
            If Not anSuccess Then
                anResult = False
            End If
        Next
        anDirectories = GetItemsInternal(aPath, False, False, True, False)
        For Each anDirectory As RemoteItem In anDirectories
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            anSuccess = DeleteDirectoryInternal(aPath & ResourceStrings.GetString(-428424082) & anDirectory.Name)
            If Not anSuccess Then
                anResult = False
            End If
        Next
        anSuccess = SendCommand(ResourceStrings.GetString(-428424190) & aPath, True)
        anResponse = GetResponse()
        If Not anSuccess OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = False
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' A two-step exchange. The first reply must carry the same prefix that leads to the password
    ''' step in ConnectInternal, and only then is the destination sent. The second reply must carry
    ''' the success prefix.
    ''' </summary>
    Private Function RenameInternal(ByVal aSource As String, ByVal aDestination As String) As Boolean
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428424177) & aSource, True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423272)) Then
            Return False
        End If
        anSent = SendCommand(ResourceStrings.GetString(-428424165) & aDestination, True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs before every data connection; an unknown DataType returns False without sending
    ''' anything, which makes OpenDataConnection fail.
    ''' </summary>
    Private Function SetTransferTypeInternal(ByVal aType As DataType) As Boolean
        Dim anResponse As String
        Dim anSent As Boolean
        Select Case aType
            Case DataType.Ascii
                anSent = SendCommand(ResourceStrings.GetString(-428424153), True)
            Case DataType.Binary
                anSent = SendCommand(ResourceStrings.GetString(-428424142), True)
            Case Else
                Return False
        End Select
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Opens an ASCII data connection for the listing command, reads until the server closes it,
    ''' then reads the control reply that follows the data. Any failure gives an empty string, which
    ''' GetItemsInternal treats as a folder with no items.
    ''' </summary>
    Private Function GetListingInternal(ByVal aPath As String) As String
        Dim anBuffer As Byte()
        Dim anText As String
        Dim anStream As Stream
        ' When OpenDataConnection returns Nothing, it has already read the control replies it
        ' caused, so nothing more is read here.
        Dim anClient As TcpClient = OpenDataConnection(ResourceStrings.GetString(-428423999), aPath, DataType.Ascii)
        If anClient Is Nothing Then
            Return String.Empty
        End If
        anStream = GetDataStream(anClient)
        If anStream Is Nothing Then
            Return String.Empty
        End If
        anText = String.Empty
        anBuffer = New Byte(miChunkSize - 1) {}
        Dim anResponse, anResult As String
        Try
            Dim anRead As Integer
            Do
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                ' A read of 0 bytes means the server closed the data connection, which marks the
                ' end of the listing; each chunk is decoded with mEncoding and appended.
                anRead = anStream.Read(anBuffer, 0, anBuffer.Length)
                anText &= mEncoding.GetString(anBuffer, 0, anRead)
            Loop While anRead > 0
            anResult = anText
        Catch ex As Exception
            anResult = String.Empty
        Finally
            anStream.Close()
            anClient.Close()
        End Try
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' The completion reply is read only after both data sockets are closed, because it follows
        ' the finished data transfer; it must be consumed here, or it would be read as the reply
        ' to the next command.
        anResponse = GetResponse()
        If Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = String.Empty
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Chooses the data type from aMode, where Auto looks only at the remote path's extension and
    ''' any unknown mode falls back to ASCII. It then copies aSource to the data socket in chunks of
    ''' up to miChunkSize bytes. aTotalTransferred is passed by value, so its increments only feed
    ''' the progress events, and directory uploads advance their own running total afterwards.
    ''' </summary>
    Private Function UploadStream(ByVal aSource As Stream, ByVal aTransferName As String, ByVal aLocalPath As String, ByVal aRemotePath As String, ByVal aFileName As String, ByVal aFileIndex As Integer, ByVal aFileCount As Integer, ByVal aFileSize As Long, ByVal aTotalSize As Long, ByVal aTotalTransferred As Long, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anBuffer As Byte()
        Dim anStream As Stream
        Dim anClient As TcpClient
        Dim anResponse As String
        Dim anResult As TransferResult = TransferResult.Success
        Dim anType As DataType
        Select Case aMode
            Case AwTransferMode.Auto
                If IsAsciiExtension(Path.GetExtension(aRemotePath)) Then
                    anType = DataType.Ascii
                Else
                    anType = DataType.Binary
                End If
            Case AwTransferMode.Ascii
                anType = DataType.Ascii
            Case AwTransferMode.Binary
                anType = DataType.Binary
            Case Else
                anType = DataType.Ascii
        End Select
        anClient = OpenDataConnection(ResourceStrings.GetString(-428423990), aRemotePath, anType)
        If anClient Is Nothing Then
            Return TransferResult.Failed
        End If
        anStream = GetDataStream(anClient)
        If anStream Is Nothing Then
            Return TransferResult.Failed
        End If
        anBuffer = New Byte(miChunkSize - 1) {}
        Try
            Dim anTransferred As Long = 0L
            Dim anRead As Integer
            If aNotify Then
                RaiseEvent TransferProgress(Me, New TransferProgressEventArgs(aTransferName, aLocalPath, aRemotePath, aFileName, aFileIndex, aFileCount, aFileSize, aTotalSize, anTransferred, aTotalTransferred, anType, TransferDirection.Upload))
            End If
            Do
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                If mbCancelTransfer Then
                    anResult = TransferResult.Cancelled
                    Exit Do
                End If
                ' A 250000-byte source with 102400-byte chunks gives reads of 102400, 102400,
                ' 45200 and 0. The zero read is still written as an empty write and reported
                ' before the loop exits.
                anRead = aSource.Read(anBuffer, 0, anBuffer.Length)
                anStream.Write(anBuffer, 0, anRead)
                anStream.Flush()
                anTransferred += anRead
                aTotalTransferred += anRead
                If aNotify Then
                    RaiseEvent TransferProgress(Me, New TransferProgressEventArgs(aTransferName, aLocalPath, aRemotePath, aFileName, aFileIndex, aFileCount, aFileSize, aTotalSize, anTransferred, aTotalTransferred, anType, TransferDirection.Upload))
                End If
                If anRead <= 0 Then
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            anResult = TransferResult.Failed
        Finally
            ' Closing the data stream is what tells the server the file is complete, so it must
            ' happen before the completion reply is read.
            anStream.Close()
            anClient.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
        anResponse = GetResponse()
        ' After a cancel, the reply is read but not checked, so the result stays Cancelled
        ' whatever the server answers.
        If Not mbCancelTransfer AndAlso Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = TransferResult.Failed
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Creates the remote folder when the listing reports it missing, using MakeDirectoryInternal
    ''' so missing parents are created too. Files go first, then subfolders when aRecursive.
    ''' aFileIndex and aTotalTransferred are shared by reference across the recursion and advance by
    ''' each file's full length even after a failure, so later progress events stay in line with the
    ''' totals counted beforehand.
    ''' </summary>
    Private Function UploadDirectoryInternal(ByVal aTransferName As String, ByVal aLocalPath As String, ByVal aRemotePath As String, ByRef aFileIndex As Integer, ByVal aFileCount As Integer, ByVal aTotalSize As Long, ByRef aTotalTransferred As Long, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean, ByVal aRecursive As Boolean) As TransferResult
        Dim anResult As TransferResult = TransferResult.Success
        Dim anFiles As String()
        Dim anCreated As Boolean
        If GetItemKindInternal(aRemotePath) = ItemKind.NotFound Then
            anCreated = MakeDirectoryInternal(aRemotePath)
            If Not anCreated Then
                Return TransferResult.Failed
            End If
        End If
        anFiles = Directory.GetFiles(aLocalPath)
        Dim anFileResult As TransferResult
        For Each anFile As String In anFiles
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            ' Cancel is checked before each file and returns at once, leaving the remaining files
            ' and folders untouched.
            If mbCancelTransfer Then
                Return TransferResult.Cancelled
            End If
            Dim anInfo As New FileInfo(anFile)
            ' Local paths are joined with one resource separator and remote paths with another, so
            ' each side keeps its own separator.
            Dim anLocalFile As String = aLocalPath & ResourceStrings.GetString(-428423977) & anInfo.Name
            Dim anRemoteFile As String = aRemotePath & ResourceStrings.GetString(-428424082) & anInfo.Name
            Try
                Using anStream As New FileStream(anLocalFile, FileMode.Open, FileAccess.Read)
                    anFileResult = UploadStream(anStream, aTransferName, anLocalFile, anRemoteFile, anInfo.Name, aFileIndex, aFileCount, anInfo.Length, aTotalSize, aTotalTransferred, aMode, aNotify)
                    anStream.Close()
                End Using
            Catch ex As Exception
                anFileResult = TransferResult.Failed
            End Try
            If anFileResult = TransferResult.Cancelled Then
                Return TransferResult.Cancelled
            End If
            ' A failed file marks the whole result as Failed, but the loop moves on to the next
            ' file; only Cancelled stops the walk.
            If anFileResult = TransferResult.Failed Then
                anResult = TransferResult.Failed
            End If
            aFileIndex += 1
            aTotalTransferred += anInfo.Length
        Next
        If aRecursive Then
            Dim anDirectories As String() = Directory.GetDirectories(aLocalPath)
            For Each anDirectory As String In anDirectories
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                If mbCancelTransfer Then
                    Return TransferResult.Cancelled
                End If
                Dim anInfo As New DirectoryInfo(anDirectory)
                Dim anRemoteDirectory As String = aRemotePath & ResourceStrings.GetString(-428424082) & anInfo.Name
                ' Subfolders always recurse with True, since reaching this branch means the caller
                ' asked for recursion.
                Dim anDirectoryResult As TransferResult = UploadDirectoryInternal(aTransferName, anDirectory, anRemoteDirectory, aFileIndex, aFileCount, aTotalSize, aTotalTransferred, aMode, aNotify, True)
                If anDirectoryResult = TransferResult.Cancelled Then
                    Return TransferResult.Cancelled
                End If
                If anDirectoryResult = TransferResult.Failed Then
                    anResult = TransferResult.Failed
                End If
            Next
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Mirrors UploadStream, reading from the data socket into aTarget. The progress arguments put
    ''' aRemotePath before aLocalPath, so in both directions the first path is the source and the
    ''' second the destination.
    ''' </summary>
    Private Function DownloadStream(ByVal aTarget As Stream, ByVal aTransferName As String, ByVal aRemotePath As String, ByVal aLocalPath As String, ByVal aFileName As String, ByVal aFileIndex As Integer, ByVal aFileCount As Integer, ByVal aFileSize As Long, ByVal aTotalSize As Long, ByVal aTotalTransferred As Long, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean) As TransferResult
        Dim anBuffer As Byte()
        Dim anStream As Stream
        Dim anClient As TcpClient
        Dim anResponse As String
        Dim anResult As TransferResult = TransferResult.Success
        Dim anType As DataType
        Select Case aMode
            Case AwTransferMode.Auto
                If IsAsciiExtension(Path.GetExtension(aRemotePath)) Then
                    anType = DataType.Ascii
                Else
                    anType = DataType.Binary
                End If
            Case AwTransferMode.Ascii
                anType = DataType.Ascii
            Case AwTransferMode.Binary
                anType = DataType.Binary
            Case Else
                anType = DataType.Ascii
        End Select
        anClient = OpenDataConnection(ResourceStrings.GetString(-428423969), aRemotePath, anType)
        If anClient Is Nothing Then
            Return TransferResult.Failed
        End If
        anStream = GetDataStream(anClient)
        If anStream Is Nothing Then
            Return TransferResult.Failed
        End If
        anBuffer = New Byte(miChunkSize - 1) {}
        Try
            Dim anTransferred As Long = 0L
            Dim anRead As Integer
            If aNotify Then
                RaiseEvent TransferProgress(Me, New TransferProgressEventArgs(aTransferName, aRemotePath, aLocalPath, aFileName, aFileIndex, aFileCount, aFileSize, aTotalSize, anTransferred, aTotalTransferred, anType, TransferDirection.Download))
            End If
            Do
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                If mbCancelTransfer Then
                    anResult = TransferResult.Cancelled
                    Exit Do
                End If
                ' A read of 0 means the server closed the data connection after the last byte.
                ' With a receive timeout of miTimeout, a stalled server raises an exception here
                ' instead, which gives Failed.
                anRead = anStream.Read(anBuffer, 0, anBuffer.Length)
                aTarget.Write(anBuffer, 0, anRead)
                aTarget.Flush()
                anTransferred += anRead
                aTotalTransferred += anRead
                If aNotify Then
                    RaiseEvent TransferProgress(Me, New TransferProgressEventArgs(aTransferName, aRemotePath, aLocalPath, aFileName, aFileIndex, aFileCount, aFileSize, aTotalSize, anTransferred, aTotalTransferred, anType, TransferDirection.Download))
                End If
                If anRead <= 0 Then
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            anResult = TransferResult.Failed
        Finally
            anStream.Close()
            anClient.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
        anResponse = GetResponse()
        If Not mbCancelTransfer AndAlso Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = TransferResult.Failed
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Creates the local folder if needed, then downloads each listed file and, when aRecursive,
    ''' each listed subfolder. Remote names that are empty, "." or "..", or that contain characters
    ''' invalid in a file name, are refused as failures, so every written file or folder lands
    ''' directly inside aLocalPath.
    ''' </summary>
    Private Function DownloadDirectoryInternal(ByVal aTransferName As String, ByVal aRemotePath As String, ByVal aLocalPath As String, ByRef aFileIndex As Integer, ByVal aFileCount As Integer, ByVal aTotalSize As Long, ByRef aTotalTransferred As Long, ByVal aMode As AwTransferMode, ByVal aNotify As Boolean, ByVal aRecursive As Boolean) As TransferResult
        Dim anFiles As RemoteItem()
        Dim anResult As TransferResult = TransferResult.Success
        If Not Directory.Exists(aLocalPath) Then
            Try
                Directory.CreateDirectory(aLocalPath)
            Catch ex As Exception
                Return TransferResult.Failed
            End Try
        End If
        anFiles = GetItemsInternal(aRemotePath, False, False, False, True)
        Dim anFileResult As TransferResult
        For Each anFile As RemoteItem In anFiles
            anFileResult = TransferResult.Success
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            If mbCancelTransfer Then
                Return TransferResult.Cancelled
            End If
            Dim anRemoteFile As String = aRemotePath & ResourceStrings.GetString(-428424082) & anFile.Name
            Dim anLocalFile As String = aLocalPath & ResourceStrings.GetString(-428423977) & anFile.Name
            If Not IsPlainLocalName(anFile.Name) Then
                anFileResult = TransferResult.Failed
            Else
                Try
                    ' FileMode.Create empties an existing local file of the same name.
                    Using anStream As New FileStream(anLocalFile, FileMode.Create, FileAccess.Write)
                        anFileResult = DownloadStream(anStream, aTransferName, anRemoteFile, anLocalFile, anFile.Name, aFileIndex, aFileCount, anFile.Size, aTotalSize, aTotalTransferred, aMode, aNotify)
                        anStream.Close()
                    End Using
                Catch ex As Exception
                    anResult = TransferResult.Failed
                End Try
            End If
            If anFileResult = TransferResult.Cancelled Then
                Return TransferResult.Cancelled
            End If
            If anFileResult = TransferResult.Failed Then
                anResult = TransferResult.Failed
            End If
            ' The index and total advance by the size the listing reported, not by the bytes
            ' actually received, matching how GetRemoteFolderStats built the totals.
            aFileIndex += 1
            aTotalTransferred += anFile.Size
        Next
        If aRecursive Then
            ' A second listing fetches the subfolders; the current and parent entries are
            ' excluded, so recursion only goes downward.
            Dim anDirectories As RemoteItem() = GetItemsInternal(aRemotePath, False, False, True, False)
            For Each anDirectory As RemoteItem In anDirectories
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                If mbCancelTransfer Then
                    Return TransferResult.Cancelled
                End If
                If Not IsPlainLocalName(anDirectory.Name) Then
                    anResult = TransferResult.Failed
                    Continue For
                End If
                Dim anRemoteDirectory As String = aRemotePath & ResourceStrings.GetString(-428424082) & anDirectory.Name
                Dim anLocalDirectory As String = aLocalPath & ResourceStrings.GetString(-428423977) & anDirectory.Name
                Dim anDirectoryResult As TransferResult = DownloadDirectoryInternal(aTransferName, anRemoteDirectory, anLocalDirectory, aFileIndex, aFileCount, aTotalSize, aTotalTransferred, aMode, aNotify, True)
                If anDirectoryResult = TransferResult.Cancelled Then
                    Return TransferResult.Cancelled
                End If
                If anDirectoryResult = TransferResult.Failed Then
                    anResult = TransferResult.Failed
                End If
            Next
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Lists the path with the current entry included and subfolders excluded. A single item is
    ''' taken as the target itself, as when a file path lists only that file. Otherwise the entry
    ''' named like the current-directory entry supplies the folder's own permissions. No match
    ''' leaves an empty string.
    ''' </summary>
    Private Function GetItemAttributeInternal(ByVal aPath As String, ByVal aSymbolic As Boolean) As String
        Dim anItems As RemoteItem()
        Dim anResult As String = String.Empty
        anItems = GetItemsInternal(aPath, True, False, False, True)
        If anItems.Length = 1 Then
            If aSymbolic Then
                anResult = anItems(0).SymbolicPermissions
            Else
                anResult = anItems(0).OctalPermissions
            End If
        Else
            For Each anItem As RemoteItem In anItems
                If anItem.Name = ResourceStrings.GetString(-428423198) Then
                    If aSymbolic Then
                        anResult = anItem.SymbolicPermissions
                        Exit For
                    End If
                    anResult = anItem.OctalPermissions
                    Exit For
                End If
            Next
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Turns a raw listing into RemoteItem entries. Lines are picked out by a Unix-style regex, or
    ''' by a DOS-style one when the first finds nothing; if neither matches, an empty array comes
    ''' back. For each line, a header regex marks the metadata part, the rest of the line becomes
    ''' the name, and the header's space-separated fields fill the item. Unix headers need exactly 8
    ''' fields and DOS headers 3; other lines are dropped.
    ''' </summary>
    Private Function GetItemsInternal(ByVal aPath As String, ByVal aIncludeCurrent As Boolean, ByVal aIncludeParent As Boolean, ByVal aIncludeDirectories As Boolean, ByVal aIncludeFiles As Boolean) As RemoteItem()
        Dim anCount As Integer
        Dim anIsDos As Boolean
        Dim anLines As String()
        Dim anListing As String = GetListingInternal(aPath)
        If anListing = String.Empty Then
            Return New RemoteItem() {}
        End If
        Dim anMatches As MatchCollection
        Dim anItems, anResult As RemoteItem()
        Dim anRegex As Regex
        Dim anPattern As String
        Dim anIsUnix As Boolean = False
        anIsDos = False
        anPattern = ResourceStrings.GetString(-428423960)
        anRegex = New Regex(anPattern)
        anMatches = anRegex.Matches(anListing)
        If 0 < anMatches.Count Then
            anIsUnix = True
            anLines = New String(anMatches.Count - 1) {}
            For anIndex As Integer = 0 To anMatches.Count - 1
                ' Trailing carriage returns are removed so that names do not end in one.
                anLines(anIndex) = anMatches(anIndex).ToString().TrimEnd(ControlChars.Cr)
            Next
        Else
            Dim anDosPattern As String = ResourceStrings.GetString(-428424055)
            Dim anDosRegex As New Regex(anDosPattern)
            Dim anDosMatches As MatchCollection = anDosRegex.Matches(anListing)
            If 0 < anDosMatches.Count Then
                anIsDos = True
                anLines = New String(anDosMatches.Count - 1) {}
                For anIndex As Integer = 0 To anDosMatches.Count - 1
                    anLines(anIndex) = anDosMatches(anIndex).ToString().TrimEnd(ControlChars.Cr)
                Next
            Else
                Return New RemoteItem() {}
            End If
        End If
        anItems = New RemoteItem(anLines.Length - 1) {}
        anCount = 0
        For Each anLine As String In anLines
            Dim anHeaderPattern As String = String.Empty
            If anIsUnix Then
                anHeaderPattern = ResourceStrings.GetString(-428424035)
            ElseIf anIsDos Then
                anHeaderPattern = ResourceStrings.GetString(-428424017)
            End If
            Dim anHeaderRegex As New Regex(anHeaderPattern)
            Dim anHeaderMatch As Match = anHeaderRegex.Match(anLine)
            Dim anHeader As String = anHeaderMatch.ToString()
            ' The header text is removed from the whole line and the remainder is trimmed, so
            ' leading or trailing spaces in a name are lost.
            Dim anName As String = anLine.Replace(anHeader, String.Empty).Trim()
            ' Replacement repeats until the first resource string no longer occurs, so that
            ' splitting on single spaces gives one field per column for the 8-field and 3-field
            ' tests.
            Do While 0 <= anHeader.IndexOf(ResourceStrings.GetString(-428423871))
                anHeader = anHeader.Replace(ResourceStrings.GetString(-428423871), ResourceStrings.GetString(-428423172))
            Loop
            Dim anFields As String() = anHeader.Trim().Split(" "c)
            If anIsUnix Then
                If anFields.Length = 8 Then
                    ' Field 0 is the permission string: its first character decides directory or
                    ' file, and the remaining characters go to PermissionParser. The current and
                    ' parent entries are included only when requested; other directories follow
                    ' aIncludeDirectories.
                    If anFields(0).ToLower().StartsWith(ResourceStrings.GetString(-428423864)) Then
                        Dim anInclude As Boolean
                        Select Case anName
                            Case ResourceStrings.GetString(-428423198)
                                anInclude = aIncludeCurrent
                            Case ResourceStrings.GetString(-428423856)
                                anInclude = aIncludeParent
                            Case Else
                                anInclude = aIncludeDirectories
                        End Select
                        If anInclude Then
                            anCount += 1
                            Dim anIndex As Integer = anCount - 1
                            Dim anPermissions As New PermissionParser(anFields(0).Substring(1))
                            anItems(anIndex) = New RemoteItem()
                            anItems(anIndex).IsDirectory = True
                            anItems(anIndex).Name = anName
                            Try
                                ' Field 4 is the size, and an unparsable value leaves the item's
                                ' default size. Fields 5 to 7 are month, day and time-or-year, and
                                ' field 2 is the owner.
                                anItems(anIndex).Size = Long.Parse(anFields(4))
                            Catch ex As Exception
                            End Try
                            anItems(anIndex).Extension = String.Empty
                            anItems(anIndex).Modified = ParseUnixDate(anFields(5), anFields(6), anFields(7))
                            anItems(anIndex).SymbolicPermissions = anPermissions.GetTextForm()
                            anItems(anIndex).OctalPermissions = anPermissions.GetNumericForm()
                            anItems(anIndex).Owner = anFields(2)
                        End If
                    End If
                    If aIncludeFiles AndAlso anFields(0).ToLower().StartsWith(ResourceStrings.GetString(-428423845)) Then
                        anCount += 1
                        Dim anIndex As Integer = anCount - 1
                        Dim anPermissions As New PermissionParser(anFields(0).Substring(1))
                        anItems(anIndex) = New RemoteItem()
                        anItems(anIndex).IsDirectory = False
                        anItems(anIndex).Name = anName
                        Try
                            anItems(anIndex).Size = Long.Parse(anFields(4))
                        Catch ex As Exception
                        End Try
                        anItems(anIndex).Extension = Path.GetExtension(anName).TrimStart("."c)
                        anItems(anIndex).Modified = ParseUnixDate(anFields(5), anFields(6), anFields(7))
                        anItems(anIndex).SymbolicPermissions = anPermissions.GetTextForm()
                        anItems(anIndex).OctalPermissions = anPermissions.GetNumericForm()
                        anItems(anIndex).Owner = anFields(2)
                    End If
                End If
            ElseIf anIsDos AndAlso anFields.Length = 3 Then
                ' DOS fields are date, time and a third column holding either the directory marker
                ' or the size, so directories get size 0 and no permissions or owner.
                If anFields(2).ToLower() = ResourceStrings.GetString(-428423837) Then
                    Dim anInclude As Boolean
                    Select Case anName
                        Case ResourceStrings.GetString(-428423198)
                            anInclude = aIncludeCurrent
                        Case ResourceStrings.GetString(-428423856)
                            anInclude = aIncludeParent
                        Case Else
                            anInclude = aIncludeDirectories
                    End Select
                    If anInclude Then
                        anCount += 1
                        Dim anIndex As Integer = anCount - 1
                        anItems(anIndex) = New RemoteItem()
                        anItems(anIndex).IsDirectory = True
                        anItems(anIndex).Name = anName
                        anItems(anIndex).Size = 0L
                        anItems(anIndex).Extension = String.Empty
                        anItems(anIndex).Modified = ParseDosDate(anFields(0) & ResourceStrings.GetString(-428423172) & anFields(1))
                        anItems(anIndex).SymbolicPermissions = String.Empty
                        anItems(anIndex).OctalPermissions = String.Empty
                        anItems(anIndex).Owner = String.Empty
                    End If
                End If
                If aIncludeFiles AndAlso anFields(2).ToLower() <> ResourceStrings.GetString(-428423837) Then
                    anCount += 1
                    Dim anIndex As Integer = anCount - 1
                    anItems(anIndex) = New RemoteItem()
                    anItems(anIndex).IsDirectory = False
                    anItems(anIndex).Name = anName
                    Try
                        anItems(anIndex).Size = Long.Parse(anFields(2))
                    Catch ex As Exception
                    End Try
                    anItems(anIndex).Extension = Path.GetExtension(anName).TrimStart("."c)
                    anItems(anIndex).Modified = ParseDosDate(anFields(0) & ResourceStrings.GetString(-428423172) & anFields(1))
                    anItems(anIndex).SymbolicPermissions = String.Empty
                    anItems(anIndex).OctalPermissions = String.Empty
                    anItems(anIndex).Owner = String.Empty
                End If
            End If
        Next
        ' anItems was sized to the number of lines, but only the first anCount slots are filled.
        ' When nothing qualified, anCount is 0 and New RemoteItem(-1) gives an empty array.
        anResult = New RemoteItem(anCount - 1) {}
        Array.Copy(anItems, 0, anResult, 0, anCount)
        Array.Sort(anResult, New RemoteItemComparer())
        Return anResult
    End Function

    ''' <summary>
    ''' Counts files and sums their listed sizes, descending into subfolders only when aRecursive.
    ''' For a file path, the listing contains just that file, giving 1 file and its size. The cancel
    ''' flag stops the walk early and returns the counts gathered so far.
    ''' </summary>
    Private Function GetRemoteFolderStats(ByVal aPath As String, ByVal aRecursive As Boolean) As FolderStats
        Dim anItems As RemoteItem()
        Dim anStats As FolderStats
        anStats = New FolderStats()
        anStats.FileCount = 0
        anStats.TotalSize = 0L
        anItems = GetItemsInternal(aPath, False, False, True, True)
        Dim anSubStats As FolderStats
        For Each anItem As RemoteItem In anItems
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            If mbCancelTransfer Then
                Exit For
            End If
            If Not anItem.IsDirectory Then
                anStats.FileCount += 1
                anStats.TotalSize += anItem.Size
            ElseIf aRecursive Then
                anSubStats = GetRemoteFolderStats(aPath & ResourceStrings.GetString(-428424082) & anItem.Name, True)
                anStats.FileCount += anSubStats.FileCount
                anStats.TotalSize += anSubStats.TotalSize
            End If
        Next
        Return anStats
    End Function

    ''' <summary>
    ''' Decides the kind from a listing that includes the current entry. Exactly one item is taken
    ''' as the answer: a file path lists only itself, and an empty folder may list only its current
    ''' entry. Otherwise a current entry marks a folder. Anything else, including an empty or failed
    ''' listing, is NotFound.
    ''' </summary>
    Private Function GetItemKindInternal(ByVal aPath As String) As ItemKind
        Dim anItems As RemoteItem() = GetItemsInternal(aPath, True, False, True, True)
        If anItems.Length = 1 Then
            If anItems(0).IsDirectory Then
                Return ItemKind.Directory
            End If
            Return ItemKind.File
        End If
        For Each anItem As RemoteItem In anItems
            If anItem.Name = ResourceStrings.GetString(-428423198) Then
                If anItem.IsDirectory Then
                    Return ItemKind.Directory
                End If
                Return ItemKind.File
            End If
        Next
        Return ItemKind.NotFound
    End Function

    ''' <summary>
    ''' Returns the second space-separated word of the reply, so a reply of the form "code NAME
    ''' more" gives "NAME". A failed command or a one-word reply gives an empty string.
    ''' </summary>
    Private Function GetSystemTypeInternal() As String
        Dim anResponse As String
        Dim anSent As Boolean = SendCommand(ResourceStrings.GetString(-428423825), True)
        anResponse = GetResponse()
        If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            Return String.Empty
        End If
        Dim anParts As String() = anResponse.Split(" "c)
        If anParts.Length < 2 Then
            Return String.Empty
        End If
        Return anParts(1)
    End Function

    ''' <summary>
    ''' Prepares a data connection for aCommand. It sets the transfer type, then either listens
    ''' locally (active mode) or connects to the address the server announces (passive mode). It
    ''' then sends aCommand, with aPath appended after a separator when aPath is not empty. That
    ''' reply must carry the data prefix, which leaves mbCommandReady False until the caller reads
    ''' the completion reply. Returns a connected client for the caller to close, or Nothing.
    ''' </summary>
    Private Function OpenDataConnection(ByVal aCommand As String, ByVal aPath As String, ByVal aType As DataType) As TcpClient
        Dim anClient As TcpClient
        Dim anResponse As String
        Dim anSent As Boolean = SetTransferTypeInternal(aType)
        If Not anSent Then
            Return Nothing
        End If
        anClient = New TcpClient()
        anClient.SendTimeout = miTimeout
        anClient.ReceiveTimeout = miTimeout
        ' Data sockets use the chunk size for their buffers, unlike the control socket.
        anClient.SendBufferSize = miChunkSize
        anClient.ReceiveBufferSize = miChunkSize
        If mintConnectMode = AwConnectMode.Active Then
            Dim anHostName As String = Dns.GetHostName()
            Dim anAddresses As IPAddress() = Dns.GetHostAddresses(anHostName)
            Dim anAddress As IPAddress = Nothing
            ' The first IPv4 address of the local host name is used, because the announced
            ' argument carries only four address bytes.
            For Each anCandidate As IPAddress In anAddresses
                If anCandidate.AddressFamily = AddressFamily.InterNetwork Then
                    anAddress = anCandidate
                    Exit For
                End If
            Next
            ' Port 0 lets the system pick a free port, which is then read back from LocalEndpoint.
            Dim anEndPoint As New IPEndPoint(anAddress, 0)
            Dim anListener As New TcpListener(anEndPoint)
            anListener.Start()
            Dim anLocalEndPoint As IPEndPoint = CType(anListener.LocalEndpoint, IPEndPoint)
            Dim anBytes As Byte() = New Byte(5) {}
            Array.Copy(anLocalEndPoint.Address.GetAddressBytes(), anBytes, 4)
            ' The port is split into high and low bytes. For port 50000, the low byte is 50000 Mod
            ' 256 = 80 and the high byte is (50000 - 80) \ 256 = 195; they are announced as the
            ' last two of six numbers after the four address bytes.
            anBytes(5) = CByte(anLocalEndPoint.Port Mod 256)
            anBytes(4) = CByte((anLocalEndPoint.Port - anBytes(5)) \ 256)
            Dim anArgument As String = String.Empty
            For Each anByte As Byte In anBytes
                anArgument = anArgument & anByte.ToString() & ResourceStrings.GetString(-428423816)
            Next
            anArgument = anArgument.Trim(","c)
            anSent = SendCommand(ResourceStrings.GetString(-428423936) & anArgument, True)
            anResponse = GetResponse()
            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
                anListener.Stop()
                Return Nothing
            End If
            If aPath = String.Empty Then
                anSent = SendCommand(aCommand, True)
            Else
                anSent = SendCommand(aCommand & ResourceStrings.GetString(-428423172) & aPath, True)
            End If
            anResponse = GetResponse()
            ' The server must answer the data command with the data prefix before it connects
            ' back; anything else stops the listener and gives up.
            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423924)) Then
                anListener.Stop()
                Return Nothing
            End If
            ' Polls without sleeping, pumping messages, until a connection is pending or more than
            ' miTimeout ms have passed, measured in ticks.
            Dim anStart As Long = DateTime.Now.Ticks
            Do
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
            Loop Until anListener.Pending() OrElse miTimeout * TimeSpan.TicksPerMillisecond < DateTime.Now.Ticks - anStart
            If anListener.Pending() Then
                anClient = anListener.AcceptTcpClient()
                anListener.Stop()
            Else
                ' The preliminary reply came, so the final one is read before the next command.
                anListener.Stop()
                GetResponse()
                Return Nothing
            End If
        Else
            anSent = SendCommand(ResourceStrings.GetString(-428423916), True)
            anResponse = GetResponse()
            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
                Return Nothing
            End If
            Dim anPattern As String = ResourceStrings.GetString(-428423903)
            Dim anRegex As New Regex(anPattern)
            Dim anMatch As Match = anRegex.Match(anResponse)
            ' The first regex match is stripped of parentheses and split on commas, and exactly
            ' six numbers are required. With the last two parts 195 and 80, the port is 195 * 256
            ' + 80 = 50000, and the first four parts form the address.
            Dim anValues As String = anMatch.ToString().Trim("("c, ")"c)
            Dim anParts As String() = anValues.Split(","c)
            If anParts.Length = 6 Then
                Dim anAddressText As String = anParts(0) & ResourceStrings.GetString(-428423198) & anParts(1) & ResourceStrings.GetString(-428423198) & anParts(2) & ResourceStrings.GetString(-428423198) & anParts(3)
                Dim anPort As Integer = Integer.Parse(anParts(4)) * 256 + Integer.Parse(anParts(5))
                Try
                    anClient.Connect(anAddressText, anPort)
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
            ' In passive mode the data socket is connected before the command is sent, so if the
            ' command is rejected the socket is closed here before returning Nothing.
            If aPath = String.Empty Then
                anSent = SendCommand(aCommand, True)
            Else
                anSent = SendCommand(aCommand & ResourceStrings.GetString(-428423172) & aPath, True)
            End If
            anResponse = GetResponse()
            If Not anSent OrElse Not anResponse.StartsWith(ResourceStrings.GetString(-428423924)) Then
                anClient.Close()
                Return Nothing
            End If
        End If
        Return anClient
    End Function

    ''' <summary>
    ''' TcpClient.GetStream throws when the client is not connected; that case is reported as
    ''' Nothing, which every caller treats as failure.
    ''' </summary>
    Private Function GetDataStream(ByVal aClient As TcpClient) As Stream
        Dim anStream As Stream
        Try
            anStream = aClient.GetStream()
        Catch ex As Exception
            anStream = Nothing
        End Try
        Return anStream
    End Function

    ''' <summary>
    ''' Writes one command line to the control stream. Any due keep-alive runs first, then the call
    ''' waits until the previous reply allows a new command. On a write error with aRetry, it closes
    ''' the connection, logs in again through ConnectInternal and resends once with aRetry False, so
    ''' a second failure does not loop.
    ''' </summary>
    Private Function SendCommand(ByVal aCommand As String, ByVal aRetry As Boolean) As Boolean
        Dim anLine As String
        Dim anResult As Boolean = True
        anLine = aCommand & ResourceStrings.GetString(-428423892)
        If mnsStream Is Nothing Then
            Return False
        End If
        If mbKeepAliveDue Then
            ' The flag is cleared before KeepAlive runs, because KeepAlive itself calls
            ' SendCommand, which would otherwise start another keep-alive.
            mbKeepAliveDue = False
            If Not KeepAlive() Then
                Return False
            End If
        End If
        ' mbCommandReady is False from each write until GetResponse reads a reply that does not
        ' start with the data prefix; this loop polls every 100 ms while pumping messages.
        Do While Not mbCommandReady
            Dim anCursor As Cursor = Cursor.Current
            Application.DoEvents()
            Cursor.Current = anCursor
            Thread.Sleep(100)
        Loop
        mbCommandReady = False
        Try
            Dim anBytes As Byte() = mEncoding.GetBytes(anLine)
            mnsStream.Write(anBytes, 0, anBytes.Length)
            mnsStream.Flush()
            Dim anDisplay As String
            ' Lines that start with this resource prefix are logged as a fixed resource text
            ' instead of their content.
            If anLine.StartsWith(ResourceStrings.GetString(-428423881)) Then
                anDisplay = ResourceStrings.GetString(-428423744)
            Else
                anDisplay = anLine
            End If
            RaiseEvent CommandSent(Me, New LogEventArgs(anDisplay))
        Catch ex As Exception
            If aRetry Then
                CloseConnection()
                If ConnectInternal() Then
                    anResult = SendCommand(aCommand, False)
                Else
                    anResult = False
                End If
            Else
                anResult = False
            End If
        End Try
        Return anResult
    End Function

    ''' <summary>
    ''' Reads the control stream until one whole reply is in. Once the text ends with the line
    ''' terminator, its first three characters are the code. If the code is followed by the
    ''' separator used between a command and its argument, the reply is a complete single line. If
    ''' the code is followed by the other marker, a multi-line reply has begun, and it ends when a
    ''' later line starts with the code and that separator. Any other form is discarded as empty.
    ''' </summary>
    Private Function GetResponse() As String
        If mnsStream Is Nothing Then
            Return String.Empty
        End If
        Dim anBuffer As Byte()
        Dim anResponse As String = String.Empty
        anBuffer = New Byte(miBufferSize - 1) {}
        Dim anRead As Integer
        Dim anCode As String
        Try
            Do
                Dim anCursor As Cursor = Cursor.Current
                Application.DoEvents()
                Cursor.Current = anCursor
                anRead = mnsStream.Read(anBuffer, 0, anBuffer.Length)
                If anRead <= 0 Then
                    Exit Do
                End If
                anResponse &= mEncoding.GetString(anBuffer, 0, anRead)
                If anResponse.EndsWith(ResourceStrings.GetString(-428423892)) Then
                    ' A terminated reply shorter than three characters makes Substring throw, and
                    ' the Catch turns that into an empty reply.
                    anCode = anResponse.Substring(0, 3)
                    If anResponse.StartsWith(anCode & ResourceStrings.GetString(-428423172)) Then
                        Exit Do
                    End If
                    If anResponse.StartsWith(anCode & ResourceStrings.GetString(-428423845)) Then
                        If 0 < anResponse.IndexOf(ResourceStrings.GetString(-428423892) & anCode & ResourceStrings.GetString(-428423172)) Then
                            Exit Do
                        End If
                    Else
                        anResponse = String.Empty
                        Exit Do
                    End If
                End If
            Loop
        Catch ex As Exception
            anResponse = String.Empty
        End Try
        RaiseEvent ResponseReceived(Me, New LogEventArgs(anResponse))
        ' A reply with the data prefix blocks further commands until a later GetResponse reads the
        ' final reply; every other reply, including an empty one, allows the next command.
        If anResponse.StartsWith(ResourceStrings.GetString(-428423924)) Then
            mbCommandReady = False
        Else
            mbCommandReady = True
        End If
        Return anResponse
    End Function

    Private Sub KeepAliveLoop()
        ' This thread never touches the connection. It only raises mbKeepAliveDue when the
        ' client was idle both before and after a full interval, and the next SendCommand on the
        ' caller's thread sends the keep-alive. If no further calls are made, nothing is sent.
        Do While mbStayAlive
            If mbAutoKeepAlive Then
                If meState = FtpState.Idle Then
                    Dim anStart As Long = DateTime.Now.Ticks
                    Dim anNow, anInterval As Long
                    Do While mbStayAlive
                        Thread.Sleep(100)
                        anNow = DateTime.Now.Ticks
                        ' Recomputed on each pass, so a new KeepAliveInterval applies mid-wait;
                        ' for example, 10000 ms is 100,000,000 ticks, checked every 100 ms.
                        anInterval = miAutoKeepAliveTimeout * TimeSpan.TicksPerMillisecond
                        If anInterval < anNow - anStart Then
                            Exit Do
                        End If
                    Loop
                    If meState = FtpState.Idle Then
                        mbKeepAliveDue = True
                    Else
                        mbKeepAliveDue = False
                    End If
                Else
                    mbKeepAliveDue = False
                End If
            Else
                mbKeepAliveDue = False
            End If
            Thread.Sleep(100)
        Loop
        mbKeepAliveDue = False
    End Sub

    ''' <summary>
    ''' Sends the resource keep-alive command and judges only the reply. Without the success prefix
    ''' it logs in again through ConnectInternal and returns that result, and SendCommand drops its
    ''' own command when this returns False.
    ''' </summary>
    Private Function KeepAlive() As Boolean
        Dim anResponse As String
        Dim anResult As Boolean = True
        SendCommand(ResourceStrings.GetString(-428423723), True)
        anResponse = GetResponse()
        If Not anResponse.StartsWith(ResourceStrings.GetString(-428423292)) Then
            anResult = ConnectInternal()
        End If
        Return anResult
    End Function

    Private Sub SetState(ByVal aState As FtpState)
        meState = aState
        RaiseEvent StateChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Switches the thread culture to the culture named by a resource string, so that
    ''' DateTime.Parse reads the DOS date and time in that format. An unparsable text returns
    ''' DateTime.MinValue.
    ''' </summary>
    Private Function ParseDosDate(ByVal aText As String) As DateTime
        Dim anCulture As CultureInfo
        Dim anResult As DateTime = DateTime.MinValue
        anCulture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo(ResourceStrings.GetString(-428423714))
        Try
            anResult = DateTime.Parse(aText)
        Catch ex As Exception
        End Try
        ' Restored after the Try; the Catch absorbs parse errors, so the caller's culture is
        ' always put back.
        Thread.CurrentThread.CurrentCulture = anCulture
        Return anResult
    End Function

    ''' <summary>
    ''' Month and day are parsed with the invariant culture. A third field without a colon is the
    ''' year. A field with a colon is a time in the current year, moved back one year when that lies
    ''' in the future, so an entry dated later this year at 14:30 becomes last year's. Any parse
    ''' error, such as a day not valid in the chosen year, returns DateTime.MinValue.
    ''' </summary>
    Private Function ParseUnixDate(ByVal aMonth As String, ByVal aDay As String, ByVal aTimeOrYear As String) As DateTime
        Dim anDay, anHour, anMinute, anMonth As Integer
        Dim anResult As DateTime = DateTime.MinValue
        Try
            Dim anYear As Integer
            Dim anDate As DateTime = DateTime.Parse(aMonth & ResourceStrings.GetString(-428423172) & aDay, CultureInfo.InvariantCulture)
            anMonth = anDate.Month
            anDay = anDate.Day
            If aTimeOrYear.IndexOf(":"c) = -1 Then
                anYear = Integer.Parse(aTimeOrYear)
                anResult = New DateTime(anYear, anMonth, anDay)
            Else
                anYear = DateTime.Now.Year
                anHour = Integer.Parse(aTimeOrYear.Split(":"c)(0))
                anMinute = Integer.Parse(aTimeOrYear.Split(":"c)(1))
                anResult = New DateTime(anYear, anMonth, anDay, anHour, anMinute, 0)
                If DateTime.Compare(DateTime.Now, anResult) < 0 Then
                    anResult = anResult.AddYears(-1)
                End If
            End If
        Catch ex As Exception
        End Try
        Return anResult
    End Function

    ''' <summary>
    ''' The extension from Path.GetExtension loses leading and trailing dots and spaces, so ".txt"
    ''' becomes "txt", and is then compared with each configured entry.
    ''' </summary>
    Private Function IsAsciiExtension(ByVal aExtension As String) As Boolean
        Dim anResult As Boolean = False
        Dim anEntry As String
        aExtension = aExtension.Trim(" "c, "."c)
        If mafExtensions IsNot Nothing Then
            For Each anEntry In mafExtensions
                If anEntry = aExtension Then
                    anResult = True
                    Exit For
                End If
            Next
        End If
        Return anResult
    End Function

    ''' <summary>
    ''' Rejects names that could not be a single local file name: empty, "." or "..", or containing
    ''' any character from Path.GetInvalidFileNameChars, which include path separator characters.
    ''' </summary>
    Private Function IsPlainLocalName(ByVal aName As String) As Boolean
        If String.IsNullOrEmpty(aName) OrElse aName = "." OrElse aName = ".." Then
            Return False
        End If
        Return aName.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Returns zeros when the folder does not exist. Files are counted and summed per folder, and
    ''' subfolders are added only when aRecursive; these totals drive UploadDirectory's progress
    ''' events.
    ''' </summary>
    Private Function GetLocalFolderStats(ByVal aDirectory As DirectoryInfo, ByVal aRecursive As Boolean) As FolderStats
        Dim anStats As FolderStats
        anStats = New FolderStats()
        anStats.FileCount = 0
        anStats.TotalSize = 0L
        If aDirectory.Exists Then
            anStats.FileCount += aDirectory.GetFiles().Length
            Dim anSubStats As FolderStats
            For Each anFile As FileInfo In aDirectory.GetFiles()
                anStats.TotalSize += anFile.Length
            Next
            If aRecursive Then
                For Each anSubDirectory As DirectoryInfo In aDirectory.GetDirectories()
                    anSubStats = GetLocalFolderStats(anSubDirectory, True)
                    anStats.FileCount += anSubStats.FileCount
                    anStats.TotalSize += anSubStats.TotalSize
                Next
            End If
        End If
        Return anStats
    End Function

#End Region

End Class
