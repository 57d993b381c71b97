''' <summary>
'''   XmlFileStore class.
''' </summary>
Public NotInheritable Class XmlFileStore

    ' =========================================================================================================================
    ' private members
    ' =========================================================================================================================

#Region "   private members"

    Private m_Serializer As System.Xml.Serialization.XmlSerializer
    Private m_file As String

#End Region


    ' =========================================================================================================================
    ' Constructor
    ' =========================================================================================================================

#Region "   Constructor"

    ''' <param name="type">
    '''   The type.
    ''' </param>
    ''' <param name="file">
    '''   The serialize file.
    ''' </param>
    Public Sub New(ByVal type As Type, ByVal file As String)
        ' initail member
        Me.m_Serializer = New System.Xml.Serialization.XmlSerializer(type)
        Me.m_file = file
    End Sub

#End Region


    ' =========================================================================================================================
    ' method
    ' =========================================================================================================================

#Region "   method"

    ' =====================================================================
    '    Serialize
    ' =====================================================================

#Region "       Save"

    ''' <summary>
    '''   Save object to text file.
    ''' </summary>
    ''' <param name="value">
    '''   Object to serialize.
    ''' </param>
    ''' <returns>
    '''   Serialize result.
    ''' </returns>
    Public Function Save(ByVal value As Object) As Boolean
        Dim fs As System.IO.FileStream = Nothing

        Try
            ' open file stream
            fs = New System.IO.FileStream(Me.m_file, IO.FileMode.Create, IO.FileAccess.Write)
            ' serialize object
            Me.m_Serializer.Serialize(fs, value)

        Catch
            ' serialize failed
            Return (False)

        Finally
            ' close file stream
            If fs IsNot Nothing Then fs.Close() : fs.Dispose()
        End Try

        ' serialize successed
        Return (True)
    End Function


#End Region

#Region "       Load"

    ''' <summary>
    '''   Load serialize object from text file.
    ''' </summary>
    ''' <returns>
    '''   Serialized object.
    '''   Or null if file not exists or file data invalid.
    ''' </returns>
    Public Function Load() As Object
        Dim value As Object

        ' check serialize file exists
        If System.IO.File.Exists(Me.m_file) = False Then Return (Nothing)

        ' load serialize object from file
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' open file stream
            fs = New System.IO.FileStream(Me.m_file, IO.FileMode.Open, IO.FileAccess.Read)
            ' deserialize object
            value = Me.m_Serializer.Deserialize(fs)

        Catch
            ' load failed
            value = Nothing

        Finally
            ' close and dispose stream
            If fs IsNot Nothing Then fs.Close() : fs.Dispose()
        End Try

        ' return serialize object
        Return (value)
    End Function

#End Region

#End Region


End Class
