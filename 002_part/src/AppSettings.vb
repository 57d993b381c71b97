Namespace DsaFtp

    ''' <summary>
    '''   Settings kept in Settings.xml: the hosts and the common options.
    ''' </summary>
    Public Class AppSettings
        ''' <summary>
        ''' Unlike Common, this starts as Nothing, so settings built in code must assign the array
        ''' before any host is indexed.
        ''' </summary>
        Public Hosts As AppHostSettings()
        Public Common As New AppCommonSettings()
    End Class

    ''' <summary>
    '''   Options that apply to every host.
    ''' </summary>
    Public Class AppCommonSettings
        Public PermissionFormat As AwPermissionFormat = AwPermissionFormat.Text
        Public TransferMode As AwTransferMode = AwTransferMode.Auto
    End Class

    ''' <summary>
    '''   Settings of one host.
    ''' </summary>
    Public Class AppHostSettings
        Public HostName As String = String.Empty
        Public Host As String = String.Empty
        Public User As String = String.Empty
        Public EncryptedPassword As String = String.Empty
        ''' <summary>
        ''' 21 is the standard FTP control port.
        ''' </summary>
        Public PortNumber As Integer = 21
        Public ConnectMode As AwConnectMode = AwConnectMode.Passive
        ''' <summary>
        ''' An empty array rather than Nothing lets Clone and HostEditDialog's String.Join work on a
        ''' host that has no extensions.
        ''' </summary>
        Public AsciiExtensions As String() = New String() {}
        Public ConnectionCheckEnabled As Boolean
        Public ConnectionCheckInterval As Integer = 60
        ''' <summary>
        ''' HostEditDialog maps this and the other enum fields to combo indexes by their numeric
        ''' value, so the member order must match the order of the combo items.
        ''' </summary>
        Public SecurityMode As AwSecurityMode = AwSecurityMode.None
        Public FtpsType As AwFtpsType = AwFtpsType.Explicit
        Public DataEncryption As Boolean
        Public StartPathL As String = String.Empty
        Public StartPathH As String = String.Empty
        Public ConnectDialup As Boolean
        Public EntryName As String = String.Empty

        Public Function Clone() As AppHostSettings
            ' MemberwiseClone shares reference fields; strings cannot be changed, but the array is
            ' cloned so that changing the copy's extensions leaves this host's untouched.
            Dim copy As AppHostSettings = CType(Me.MemberwiseClone(), AppHostSettings)
            copy.AsciiExtensions = CType(Me.AsciiExtensions.Clone(), String())
            Return copy
        End Function
    End Class

End Namespace
