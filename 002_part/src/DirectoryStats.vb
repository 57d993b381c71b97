''' <summary>
'''   Number of files and their total size in a local folder.
''' </summary>
Public Structure DirectoryStats
    Public FilesNum As Integer
    Public TotalFileSize As Long
End Structure
