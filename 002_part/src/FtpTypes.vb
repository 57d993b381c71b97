''' <summary>
'''   Result of a transfer.
''' </summary>
Public Enum TransferOutcome
    Success
    Failed
    Aborted
End Enum

''' <summary>
'''   What a remote path names.
''' </summary>
Public Enum PathKind
    NotExisting
    File
    Directory
End Enum

''' <summary>
'''   Whether the client is free for another command.
''' </summary>
Public Enum GuardResult
    Normal
    Busy
End Enum

''' <summary>
'''   Transfer type of the data connection.
''' </summary>
Public Enum FtpSession
    Ascii
    Binary
End Enum

''' <summary>
'''   Direction of a transfer in progress.
''' </summary>
Public Enum ProgressPhase
    Upload
    Download
End Enum

''' <summary>
'''   Security of the connection.
''' </summary>
Public Enum AwSecurityMode
    None
    SSL
    TLS
End Enum

''' <summary>
'''   How FTPS is started.
''' </summary>
Public Enum AwFtpsType
    None
    Explicit
    Implicit
End Enum

''' <summary>
'''   FTPS mode shown in the About dialog.
''' </summary>
Public Enum TlsMode
    Explicit
End Enum

Public Delegate Sub LogHandler(ByVal sender As Object, ByVal e As LogEventArgs)

Public Delegate Sub ProgressHandler(ByVal sender As Object, ByVal e As FileTransferEventArgs)
