''' <summary>
'''   The program's name, version and edition, from the assembly's attributes.
''' </summary>
Public NotInheritable Class AppInfo

    ''' <summary>The edition whose connect path applies the host's FTPS settings.</summary>
    Public Const Edition As String = "<EDITION_FTPS>"

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Title() As String
        Get
            Return CType(Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(System.Reflection.AssemblyTitleAttribute)), System.Reflection.AssemblyTitleAttribute).Title
        End Get
    End Property

    Public Shared ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    Public Shared ReadOnly Property Copyright() As String
        Get
            Return CType(Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), GetType(System.Reflection.AssemblyCopyrightAttribute)), System.Reflection.AssemblyCopyrightAttribute).Copyright
        End Get
    End Property

End Class
