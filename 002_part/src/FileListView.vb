''' <summary>
'''   The list view of the local and the remote files.
''' </summary>
Public NotInheritable Class FileListView
    Inherits ListView
End Class
