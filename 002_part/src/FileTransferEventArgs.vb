''' <summary>
'''   Provides data for file transfer progress events.
''' </summary>
Public NotInheritable Class FileTransferEventArgs
    Inherits EventArgs

    ' =========================================================================================================================
    ' private members
    ' =========================================================================================================================

#Region "   private members"

    Private m_fileName As String
    Private m_remotePath As String
    Private m_localPath As String
    Private m_message As String
    Private m_completed As Integer
    Private m_total As Integer
    Private m_bytesTransferred As Long
    Private m_totalBytes As Long
    Private m_speed As Long
    Private m_elapsed As Long
    Private m_session As FtpSession
    Private m_operation As ProgressPhase

#End Region


    ' =========================================================================================================================
    ' constructor
    ' =========================================================================================================================

#Region "   constructor"

    Public Sub New(ByVal fileName As String, ByVal remotePath As String, ByVal localPath As String, ByVal message As String, _
                   ByVal completed As Integer, ByVal total As Integer, _
                   ByVal bytesTransferred As Long, ByVal totalBytes As Long, ByVal speed As Long, ByVal elapsed As Long, _
                   ByVal session As FtpSession, ByVal operation As ProgressPhase)
        m_fileName = fileName
        m_remotePath = remotePath
        m_localPath = localPath
        m_message = message
        m_completed = completed
        m_total = total
        m_bytesTransferred = bytesTransferred
        m_totalBytes = totalBytes
        m_speed = speed
        m_elapsed = elapsed
        m_session = session
        m_operation = operation
    End Sub

#End Region


    ' =========================================================================================================================
    ' properties
    ' =========================================================================================================================

#Region "   properties"

    Public Function GetFileName() As String
        Return (m_fileName)
    End Function

    Public Function GetRemotePath() As String
        Return (m_remotePath)
    End Function

    Public Function GetLocalPath() As String
        Return (m_localPath)
    End Function

    Public Function GetMessage() As String
        Return (m_message)
    End Function

    Public Function GetCompleted() As Integer
        Return (m_completed)
    End Function

    Public Function GetTotal() As Integer
        Return (m_total)
    End Function

    Public Function GetBytesTransferred() As Long
        Return (m_bytesTransferred)
    End Function

    Public Function GetTotalBytes() As Long
        Return (m_totalBytes)
    End Function

    Public Function GetSpeed() As Long
        Return (m_speed)
    End Function

    Public Function GetElapsed() As Long
        Return (m_elapsed)
    End Function

    Public Function GetSession() As FtpSession
        Return (m_session)
    End Function

    Public Function GetOperation() As ProgressPhase
        Return (m_operation)
    End Function

#End Region

End Class
