''' <summary>
'''   Number of files and their total size in a remote folder.
''' </summary>
Public Structure DirectorySize
    Public FileCount As Integer
    Public TotalBytes As Long
End Structure
