''' <summary>
'''   Number of files and their total size in a remote folder, or in a local one that FtpClient uploads.
''' </summary>
Public Structure DirectorySize
    Public FileCount As Integer
    Public TotalBytes As Long
End Structure
