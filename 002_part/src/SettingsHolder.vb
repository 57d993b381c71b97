''' <summary>
'''   Contains members to access serialize files.
''' </summary>
Public NotInheritable Class SettingsHolder

    Public Shared XmlStore As XmlFileStore = New XmlFileStore(GetType(DsaFtp.AppSettings), System.Windows.Forms.Application.StartupPath & "\Settings.xml")
    Public Shared Current As DsaFtp.AppSettings = New DsaFtp.AppSettings()

    ''' <remarks>
    '''   Can not instantiate this class.
    ''' </remarks>
    Private Sub New()

    End Sub

End Class
