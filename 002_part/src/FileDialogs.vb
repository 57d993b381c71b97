Option Explicit On
Option Strict On


''' <summary>
'''   FileDialogs class contains methods for file open and save dialog boxes
''' </summary>
Public NotInheritable Class FileDialogs

    ''' <remarks>
    '''   Can not instantiate this class.
    ''' </remarks>
    Private Sub New()

    End Sub


    ' ===========================================================================================================================
    '   OpenFile
    ' ===========================================================================================================================

#Region "   OpenFile"

    ''' <summary>
    '''   Start FileOpen dialog with base setting.
    ''' </summary>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="initialFile">
    '''   Initial filename value.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filename that user selected.
    ''' </returns>
    ''' <remarks>
    '''   If filter is empty, the default filter is used.
    ''' </remarks>
    ''' <example>
    '''   <code>Dim filename As String</code>
    '''   <code>filename = FileDialogs.OpenFile("open", "C:\Doc", "a.txt", "All Files(*.*)|*.*")</code>
    ''' </example>
    ''' <seealso cref="OpenFileDialog"></seealso>
    Public Shared Function OpenFile(ByVal title As String, ByVal initialDir As String, ByVal initialFile As String, ByVal filter As String) As String
        Return (FileDialogs.OpenFile(Nothing, title, initialDir, initialFile, filter))
    End Function

    ''' <summary>
    '''   Start FileOpen dialog with base setting.
    ''' </summary>
    ''' <param name="owner">
    '''   Owner window of the dialog box.
    ''' </param>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="initialFile">
    '''   Initial filename value.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filename that user selected.
    ''' </returns>
    Public Shared Function OpenFile(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDir As String, ByVal initialFile As String, ByVal filter As String) As String
        Dim dlg As OpenFileDialog
        Dim result As DialogResult
        Dim fileName As String = String.Empty

        ' create dialog box
        dlg = New OpenFileDialog()
        If title <> String.Empty Then
            dlg.Title = title
        End If
        If initialDir <> String.Empty Then
            dlg.InitialDirectory = initialDir
        End If
        If initialFile <> String.Empty Then
            dlg.FileName = initialFile
        End If
        If filter <> String.Empty Then
            dlg.Filter = filter
        Else
            dlg.Filter = StringResources.GetString(322691272)
        End If

        ' show dialog box
        If owner IsNot Nothing Then
            result = dlg.ShowDialog(owner)
        Else
            result = dlg.ShowDialog()
        End If
        If result = DialogResult.OK Then
            fileName = dlg.FileName
        End If

        Return (fileName)
    End Function

#End Region


    ' ===========================================================================================================================
    '   OpenFiles
    ' ===========================================================================================================================

#Region "   OpenFiles"

    ''' <summary>
    '''   Start FileOpen dialog with multi select.
    ''' </summary>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filenames that user selected, or Nothing.
    ''' </returns>
    ''' <remarks>
    '''   If filter is empty, the default filter is used.
    ''' </remarks>
    ''' <seealso cref="OpenFileDialog"></seealso>
    Public Shared Function OpenFiles(ByVal title As String, ByVal initialDir As String, ByVal filter As String) As String()
        Return (FileDialogs.OpenFiles(Nothing, title, initialDir, filter))
    End Function

    ''' <summary>
    '''   Start FileOpen dialog with multi select.
    ''' </summary>
    ''' <param name="owner">
    '''   Owner window of the dialog box.
    ''' </param>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filenames that user selected, or Nothing.
    ''' </returns>
    Public Shared Function OpenFiles(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDir As String, ByVal filter As String) As String()
        Dim dlg As OpenFileDialog
        Dim fileNames As String() = Nothing

        ' create dialog box
        dlg = New OpenFileDialog()
        If title <> String.Empty Then
            dlg.Title = title
        End If
        If initialDir <> String.Empty Then
            dlg.InitialDirectory = initialDir
        End If
        If filter <> String.Empty Then
            dlg.Filter = filter
        Else
            dlg.Filter = StringResources.GetString(322691272)
        End If
        dlg.Multiselect = True

        ' show dialog box
        Try
            Dim result As DialogResult
            If owner IsNot Nothing Then
                result = dlg.ShowDialog(owner)
            Else
                result = dlg.ShowDialog()
            End If
            If result = DialogResult.OK Then
                fileNames = dlg.FileNames
            End If
        Catch ex As Exception
            Dim message As String = ex.Message & StringResources.GetString(322691327)
            MessageBox.Show(message, StringResources.GetString(322691269), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try

        Return (fileNames)
    End Function

#End Region


    ' ===========================================================================================================================
    '   SaveFile
    ' ===========================================================================================================================

#Region "   SaveFile"

    ''' <summary>
    '''   Start FileSave dialog with base setting.
    ''' </summary>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="initialFile">
    '''   Initial filename value.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filename that user selected.
    ''' </returns>
    ''' <remarks>
    '''   If filter is empty, the default filter is used.
    ''' </remarks>
    ''' <example>
    '''   <code>Dim filename As String</code>
    '''   <code>filename = FileDialogs.SaveFile("save", "C:\Doc", "a.txt", "All Files(*.*)|*.*")</code>
    ''' </example>
    ''' <seealso cref="SaveFileDialog"></seealso>
    Public Shared Function SaveFile(ByVal title As String, ByVal initialDir As String, ByVal initialFile As String, ByVal filter As String) As String
        ' show dialog box
        Return (FileDialogs.SaveFile(Nothing, title, initialDir, initialFile, filter))
    End Function

    ''' <summary>
    '''   Start FileSave dialog with base setting.
    ''' </summary>
    ''' <param name="owner">
    '''   Owner window of the dialog box.
    ''' </param>
    ''' <param name="title">
    '''   Dialog box title.
    ''' </param>
    ''' <param name="initialDir">
    '''   Initial directory.
    ''' </param>
    ''' <param name="initialFile">
    '''   Initial filename value.
    ''' </param>
    ''' <param name="filter">
    '''   File dialog filter.
    ''' </param>
    ''' <returns>
    '''   Filename that user selected.
    ''' </returns>
    Public Shared Function SaveFile(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDir As String, ByVal initialFile As String, ByVal filter As String) As String
        Dim dlg As SaveFileDialog
        Dim result As DialogResult
        Dim fileName As String = String.Empty

        ' create dialog box
        dlg = New SaveFileDialog()
        If title <> String.Empty Then
            dlg.Title = title
        End If
        If initialDir <> String.Empty Then
            dlg.InitialDirectory = initialDir
        End If
        If initialFile <> String.Empty Then
            dlg.FileName = initialFile
        End If
        If filter <> String.Empty Then
            dlg.Filter = filter
        Else
            dlg.Filter = StringResources.GetString(322691272)
        End If

        ' show dialog box
        If owner IsNot Nothing Then
            result = dlg.ShowDialog(owner)
        Else
            result = dlg.ShowDialog()
        End If
        If result = DialogResult.OK Then
            fileName = dlg.FileName
        End If

        Return (fileName)
    End Function

#End Region

End Class
