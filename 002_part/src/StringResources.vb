''' <summary>
'''   Stands for the program's hidden strings: every call returns the number it is given, as text.
''' </summary>
Public NotInheritable Class StringResources

    Private Sub New()
    End Sub

    Public Shared Function aaf(ByVal id As Integer) As String
        Return id.ToString()
    End Function

    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Class
