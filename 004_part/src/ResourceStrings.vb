''' <summary>
''' Stands for the client's hidden strings: every call returns the number it is given, as text.
''' </summary>
Public NotInheritable Class ResourceStrings

    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Class
