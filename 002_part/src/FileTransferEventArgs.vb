''' <summary>
'''   Provides data for file transfer progress events.
'''   The source path is the local one on upload and the remote one on download; the target path is the other.
''' </summary>
Public NotInheritable Class FileTransferEventArgs
    Inherits EventArgs

    ' =========================================================================================================================
    ' private members
    ' =========================================================================================================================

#Region "   private members"

    ''' <summary>
    ''' Every field is assigned once in the constructor and is read afterwards only through the Get
    ''' methods, so an instance does not change after it has been created.
    ''' </summary>
    Private m_transferName As String
    Private m_sourcePath As String
    Private m_targetPath As String
    Private m_fileName As String
    Private m_completed As Integer
    Private m_total As Integer
    ''' <summary>
    ''' The four Long fields hold the size and transferred amounts, while m_completed and m_total
    ''' above are Integer values, so only the Long group can carry amounts beyond Integer.MaxValue.
    ''' </summary>
    Private m_fileSize As Long
    Private m_totalBytes As Long
    Private m_fileTransferred As Long
    Private m_totalTransferred As Long
    Private m_transferType As FtpSession
    Private m_operation As ProgressPhase

#End Region


    ' =========================================================================================================================
    ' constructor
    ' =========================================================================================================================

#Region "   constructor"

    ''' <summary>
    ''' Arguments are stored exactly as given, with no checks, so a Nothing path or name, or
    ''' negative or inconsistent amounts, reach event handlers unchanged; the parameter order
    ''' follows the field order, and because many of them share a type, a swapped positional
    ''' argument compiles without error.
    ''' </summary>
    Public Sub New(ByVal transferName As String, ByVal sourcePath As String, ByVal targetPath As String, ByVal fileName As String, _
                   ByVal completed As Integer, ByVal total As Integer, _
                   ByVal fileSize As Long, ByVal totalBytes As Long, ByVal fileTransferred As Long, ByVal totalTransferred As Long, _
                   ByVal transferType As FtpSession, ByVal operation As ProgressPhase)
        m_transferName = transferName
        m_sourcePath = sourcePath
        m_targetPath = targetPath
        m_fileName = fileName
        m_completed = completed
        m_total = total
        m_fileSize = fileSize
        m_totalBytes = totalBytes
        m_fileTransferred = fileTransferred
        m_totalTransferred = totalTransferred
        m_transferType = transferType
        m_operation = operation
    End Sub

#End Region


    ' =========================================================================================================================
    ' properties
    ' =========================================================================================================================

#Region "   properties"

    ''' <summary>
    ''' The Get methods return the stored values untouched, with no computing or formatting, so any
    ''' derived figure such as a percentage must be worked out by the handler.
    ''' </summary>
    Public Function GetTransferName() As String
        Return (m_transferName)
    End Function

    Public Function GetSourcePath() As String
        Return (m_sourcePath)
    End Function

    Public Function GetTargetPath() As String
        Return (m_targetPath)
    End Function

    Public Function GetFileName() As String
        Return (m_fileName)
    End Function

    Public Function GetCompleted() As Integer
        Return (m_completed)
    End Function

    Public Function GetTotal() As Integer
        Return (m_total)
    End Function

    Public Function GetFileSize() As Long
        Return (m_fileSize)
    End Function

    Public Function GetTotalBytes() As Long
        Return (m_totalBytes)
    End Function

    ''' <summary>
    ''' GetFileTransferred and GetFileSize relate to the current file, while GetTotalTransferred and
    ''' GetTotalBytes cover the whole transfer; handlers must pair them the same way when they
    ''' compute progress.
    ''' </summary>
    Public Function GetFileTransferred() As Long
        Return (m_fileTransferred)
    End Function

    Public Function GetTotalTransferred() As Long
        Return (m_totalTransferred)
    End Function

    Public Function GetTransferType() As FtpSession
        Return (m_transferType)
    End Function

    ''' <summary>
    ''' The phase value is returned exactly as passed to the constructor; nothing here checks that
    ''' it agrees with the counters.
    ''' </summary>
    Public Function GetOperation() As ProgressPhase
        Return (m_operation)
    End Function

#End Region

End Class
