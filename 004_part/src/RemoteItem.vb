''' <summary>
''' One entry of a remote directory listing.
''' </summary>
Public NotInheritable Class RemoteItem
    Public Name As String
    Public IsDirectory As Boolean
    Public Size As Long
    Public Extension As String
    Public Modified As DateTime
    Public SymbolicPermissions As String
    Public OctalPermissions As String
    Public Owner As String
End Class

''' <summary>
''' Sorts RemoteItem entries: directories first, then by name.
''' </summary>
Public NotInheritable Class RemoteItemComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim itemX As RemoteItem = CType(x, RemoteItem)
        Dim itemY As RemoteItem = CType(y, RemoteItem)
        If itemX.IsDirectory <> itemY.IsDirectory Then
            Return If(itemX.IsDirectory, -1, 1)
        End If
        Return String.Compare(itemX.Name, itemY.Name)
    End Function

End Class
