Public Delegate Sub TransferProgressEventHandler(ByVal sender As Object, ByVal e As TransferProgressEventArgs)

''' <summary>
''' Progress of one transfer: the file within the whole transfer, and the bytes moved so far.
''' SourcePath is the local path on upload and the remote path on download; TargetPath the other.
''' </summary>
Public NotInheritable Class TransferProgressEventArgs
    Inherits EventArgs

    Public ReadOnly TransferName As String
    Public ReadOnly SourcePath As String
    Public ReadOnly TargetPath As String
    Public ReadOnly FileName As String
    Public ReadOnly FileIndex As Integer
    Public ReadOnly FileCount As Integer
    Public ReadOnly FileSize As Long
    Public ReadOnly TotalSize As Long
    Public ReadOnly FileTransferred As Long
    Public ReadOnly TotalTransferred As Long
    Public ReadOnly Type As DataType
    Public ReadOnly Direction As TransferDirection

    Public Sub New(ByVal transferName As String, ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, _
                   ByVal fileIndex As Integer, ByVal fileCount As Integer, ByVal fileSize As Long, ByVal totalSize As Long, _
                   ByVal fileTransferred As Long, ByVal totalTransferred As Long, ByVal type As DataType, ByVal direction As TransferDirection)
        Me.TransferName = transferName
        Me.SourcePath = sourcePath
        Me.TargetPath = targetPath
        Me.FileName = fileName
        Me.FileIndex = fileIndex
        Me.FileCount = fileCount
        Me.FileSize = fileSize
        Me.TotalSize = totalSize
        Me.FileTransferred = fileTransferred
        Me.TotalTransferred = totalTransferred
        Me.Type = type
        Me.Direction = direction
    End Sub

End Class
