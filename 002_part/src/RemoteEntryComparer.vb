''' <summary>
'''   IComparer class for FileEntry instance array.
''' </summary>
Public NotInheritable Class RemoteEntryComparer
    Implements IComparer


    ' =============================================================================
    '  IComparer Members
    ' =============================================================================

#Region "   IComparer Members"

    ''' <summary>
    '''   Compares two FileEntry instance and returns a value
    '''   indicationg whether one is less than, equal to, or greater than the other.
    ''' </summary>
    ''' <exception cref="InvalidCastException">
    '''   x and y are not of type FileEntry.
    ''' </exception>
    ''' <param name="x">
    '''   The first item to compare.
    ''' </param>
    ''' <param name="y">
    '''   The second items to compare.
    ''' </param>
    ''' <returns>
    '''   If x less than y, return -1.
    '''   If x equals y, return 0.
    '''   If x greater than y, return 1.
    ''' </returns>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' check parameter x, y 
        Dim itemX As FileEntry = CType(x, FileEntry)
        Dim itemY As FileEntry = CType(y, FileEntry)

        ' comparison string
        Dim sx As String
        Dim sy As String
        If itemX.IsDirectory Then
            sx = "0"
        Else
            sx = "3"
        End If
        If itemY.IsDirectory Then
            sy = "0"
        Else
            sy = "3"
        End If

        ' directories first, then sort by name
        Return (String.Compare(sx + itemX.FileName, sy + itemY.FileName))
    End Function

#End Region

End Class
