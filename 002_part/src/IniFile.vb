Option Explicit On
Option Strict On


Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text


''' <summary>
'''   IniFile class.
''' </summary>
Public NotInheritable Class IniFile

    ' ========================================================================================================================================
    '    Win32 API
    ' ========================================================================================================================================

#Region "   Win32 API"

    ''' <summary>
    '''   Reads data from an init (.ini) file. 
    '''   This function searches the file specified by the lpFileName parameter for a item name that matches a name specified by the lpKeyName parameter under the category name specified by the lpAppName parameter. 
    '''   If this item name is found, the function copies the corresponding data to the buffer specified by the lpReturnedString parameter; otherwise, the default data specified by the lpDefault parameter is copied. 
    '''   Subsequent calls to the GetPrivateProfileString function for the same category and item name, following a call in which the file is updated with changed data, return the updated data.
    ''' </summary>
    ''' <param name="section">
    '''   The name of the category in which the item resides. 
    ''' </param>
    ''' <param name="key">
    '''   The key name for which the associated data is desired. 
    ''' </param>
    ''' <param name="defaultValue">
    '''   The default value for the name of the item. 
    '''   This parameter cannot be NULL, but it can be an empty string.
    ''' </param>
    ''' <param name="data">
    '''   A pointer to a buffer that receives the contents of the item name whose name is specified by the lpKeyName parameter under the category name specified by the lpAppName parameter.
    ''' </param>
    ''' <param name="dataSize">
    '''   Size of the buffer of the string read.
    ''' </param>
    ''' <param name="fileName">
    '''   The name of the initialization file for which data is to be retrieved.
    '''   If this parameter does not contain a full path to the .ini file, the system searches for the file in the Windows directory.
    ''' </param>
    ''' <returns>
    '''   The return value is the number of characters copied to the buffer, not including the terminating NULL character.
    ''' </returns>
    ''' <remarks>
    '''   To write the data to the same category, you call WritePrivateProfileString.
    ''' </remarks>
    <DllImport("kernel32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function GetPrivateProfileString(ByVal section As String, _
                                                    ByVal key As String, _
                                                    ByVal defaultValue As String, _
                                                    ByVal data As StringBuilder, _
                                                    ByVal dataSize As Int32, _
                                                    ByVal fileName As String) As Int32

    End Function


    ''' <summary>
    '''   Copies a string into the specified section of an initialization file.
    ''' </summary>
    ''' <param name="section">
    '''   The name of the category in which the strings data resides.
    ''' </param>
    ''' <param name="key">
    '''   The name of the item to be copied.
    '''   If this parameter is set to NULL, the entire item name section (all items in this section) is deleted from the initialization file.
    ''' </param>
    ''' <param name="data">
    '''   A null-terminated string to be written to the file.
    '''   If this parameter is NULL, the key specified by the lpKeyName parameter is deleted.
    ''' </param>
    ''' <param name="filename"> 
    '''   The name of the initialization file.
    '''   If this parameter does not contain a full path to the file, 
    '''   the function searches for the file in the Windows directory. 
    ''' </param>
    ''' <returns>
    '''   If the function successfully copies the string to the initialization file, the return value is a nonzero value.
    '''   If the function fails, the return value is zero.
    ''' </returns>
    <DllImport("kernel32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function WritePrivateProfileString(ByVal section As String, _
                                                      ByVal key As String, _
                                                      ByVal data As String, _
                                                      ByVal filename As String) As Int32
    End Function

#End Region


    ' ========================================================================================================================================
    ' private members
    ' ========================================================================================================================================

#Region "   private members"

    ' the file name of ini
    Private m_file As String

#End Region


    ' ========================================================================================================================================
    ' constructor
    ' ========================================================================================================================================

#Region "   constructor"

    ''' <param name="fileName">
    '''   The ini file name.
    ''' </param>
    Public Sub New(ByVal fileName As String)
        Me.m_file = fileName
    End Sub

    ''' <summary>
    '''   Use the ini file named after the application in the startup folder.
    ''' </summary>
    Public Sub New()
        Me.m_file = System.Windows.Forms.Application.StartupPath & "\" & System.Windows.Forms.Application.ProductName & ".ini"
    End Sub

#End Region


    ' ========================================================================================================================================
    ' method
    ' ========================================================================================================================================

#Region "   method"

    ' ===================================================================
    '    ReadValue
    ' ===================================================================

#Region "       ReadValue"

    ''' <summary>
    '''   Get value in ini file.
    ''' </summary>
    ''' <param name="section"> Section name. </param>
    ''' <param name="key"> Key name. </param>
    ''' <param name="defaultValue"> The default value that return when not in ini. </param>
    ''' <returns> The data in ini, or defaultValue if no data found. </returns>
    Public Function ReadValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        ' buffer size
        Dim size As Integer = 256
        Dim sb As New StringBuilder(size)

        ' read data
        IniFile.GetPrivateProfileString(section, key, defaultValue, sb, size, Me.m_file)

        ' return result
        Return (sb.ToString())
    End Function

#End Region


    ' ===================================================================
    '    WriteValue
    ' ===================================================================

#Region "       WriteValue"

    ''' <summary>
    '''   Save value to ini file.
    ''' </summary>
    ''' <param name="section"> Section name. </param>
    ''' <param name="key"> Key name. </param>
    ''' <param name="value"> Data value. </param>
    Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
        ' if no value specified, clear then value
        If value = String.Empty Then
            ' clear
            IniFile.WritePrivateProfileString(section, key, String.Empty, Me.m_file)

        Else
            ' write data
            value = value.Trim()
            IniFile.WritePrivateProfileString(section, key, value, Me.m_file)

        End If
    End Sub

#End Region

#End Region

End Class
