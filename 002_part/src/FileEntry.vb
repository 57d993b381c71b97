''' <summary>
'''   One entry of a local or remote file list.
''' </summary>
Public NotInheritable Class FileEntry

    Public FileName As String = String.Empty
    Public FileLength As Long
    Public FileExtension As String = String.Empty
    Public FileDateTime As Date
    Public Permission As String = String.Empty
    Public PermissionNumber As String = String.Empty
    Public Owner As String = String.Empty
    Public IsDirectory As Boolean

End Class
