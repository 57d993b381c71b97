''' <summary>
'''   WindowStateStore class.
''' </summary>
Public NotInheritable Class WindowStateStore

    ' =========================================================================================================================
    ' private members
    ' =========================================================================================================================

#Region "   private members"

    ' file name of settings
    Private m_inifile As IniFile = New IniFile()


#End Region


    ' =========================================================================================================================
    ' constructor
    ' =========================================================================================================================

#Region "   constructor"

    ''' <param name="filename">
    '''   The filename to save settings.
    ''' </param>
    Public Sub New(ByVal filename As String)
        Me.m_inifile = New IniFile(filename)
    End Sub

    Public Sub New()
        Me.m_inifile = New IniFile(Application.StartupPath & "\" & Application.ProductName & ".ini")
    End Sub

#End Region


    ' =========================================================================================================================
    '   Method
    ' =========================================================================================================================

#Region "   Method"

#Region "       Save : Location"

    ''' <summary>
    '''   Save Form Location to ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub SaveLocation(ByVal form As System.Windows.Forms.Form)
        ' if form.WS_Normal, save Left,Top
        If form.WindowState = FormWindowState.Normal Then
            Me.m_inifile.WriteValue(form.Name, "Left", form.Left.ToString)
            Me.m_inifile.WriteValue(form.Name, "Top", form.Top.ToString)
        End If
    End Sub

#End Region


#Region "       Load : Location"

    ''' <summary>
    '''   Load form Location from ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub RestoreLocation(ByVal form As System.Windows.Forms.Form)
        Dim strLeft As String = Me.m_inifile.ReadValue(form.Name, "Left", form.Left.ToString)
        Dim strTop As String = Me.m_inifile.ReadValue(form.Name, "Top", form.Top.ToString)

        Try
            ' get saved value
            form.Left = Integer.Parse(strLeft)
            form.Top = Integer.Parse(strTop)
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "       Save : Size"

    ''' <summary>
    '''   Save Form Size to ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub SaveSize(ByVal form As System.Windows.Forms.Form)
        ' if form.WS_Normal, save Width,Height 
        If form.WindowState = FormWindowState.Normal Then
            Me.m_inifile.WriteValue(form.Name, "Width", form.Width.ToString)
            Me.m_inifile.WriteValue(form.Name, "Height", form.Height.ToString)
        End If
    End Sub

#End Region


#Region "       Load : Size"

    ''' <summary>
    '''   Load form Size from ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub RestoreSize(ByVal form As System.Windows.Forms.Form)
        Dim strWidth As String = Me.m_inifile.ReadValue(form.Name, "Width", form.Width.ToString)
        Dim strHeight As String = Me.m_inifile.ReadValue(form.Name, "Height", form.Height.ToString)

        ' get saved value
        Try
            form.Width = Integer.Parse(strWidth)
            form.Height = Integer.Parse(strHeight)
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "       Save : WindowState"

    ''' <summary>
    '''   Save Form WindowState to ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub SaveState(ByVal form As System.Windows.Forms.Form)
        ' save value
        Me.m_inifile.WriteValue(form.Name, "WindowState", form.WindowState.ToString)
    End Sub

#End Region


#Region "       Load : WindowState"

    ''' <summary>
    '''   Load Form WindowState from ini file.
    ''' </summary>
    ''' <param name="form">TopLevel Form of application.</param>
    Public Sub RestoreState(ByVal form As System.Windows.Forms.Form)
        Dim strWinStat As String

        ' get saved value
        strWinStat = Me.m_inifile.ReadValue(form.Name, "WindowState", FormWindowState.Normal.ToString)

        ' set winodw state
        If strWinStat = FormWindowState.Maximized.ToString Then
            form.WindowState = FormWindowState.Maximized
        Else
            form.WindowState = FormWindowState.Normal
        End If
    End Sub

#End Region

#End Region

End Class
