''' <summary>
''' Working state of the client: Busy while a public call runs, Idle otherwise.
''' </summary>
Public Enum FtpState
    Idle
    Busy
End Enum

''' <summary>
''' Transfer type set on the server before each data connection.
''' </summary>
Public Enum DataType
    Ascii
    Binary
End Enum

Public Enum TransferDirection
    Upload
    Download
End Enum

Public Enum TransferResult
    Success
    Failed
    Cancelled
End Enum

''' <summary>
''' What a remote path names.
''' </summary>
Public Enum ItemKind
    NotFound
    File
    Directory
End Enum

''' <summary>
''' File count and total size of a folder.
''' </summary>
Public NotInheritable Class FolderStats
    Public FileCount As Integer
    Public TotalSize As Long
End Class
