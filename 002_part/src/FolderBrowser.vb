Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Text


''' <summary>
'''   FolderBrowser class shows the shell folder browse dialog box.
''' </summary>
Public NotInheritable Class FolderBrowser

    ' =========================================================================================================================
    '   Win32 API
    ' =========================================================================================================================

#Region "   Win32 API"

    ''' <summary>
    ''' The allocator obtained through SHGetMalloc is used in the Finally block of ShowDialog to
    ''' release the item id lists that the shell returns for the root folder and for the chosen
    ''' folder.
    ''' </summary>
    <DllImport("shell32.dll")> _
    Private Shared Function SHGetMalloc(<Out()> ByRef ppMalloc As IShellMalloc) As Integer
    End Function

    <DllImport("shell32.dll")> _
    Private Shared Function SHGetSpecialFolderLocation(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByRef ppidl As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' This call, SHBrowseForFolder, SendMessage and SetWindowText all use Ansi marshaling, which
    ''' matches the LPStr Title field in BrowseInfo.
    ''' </summary>
    <DllImport("shell32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function SHGetPathFromIDList(ByVal pidl As IntPtr, ByVal pszPath As StringBuilder) As Integer
    End Function

    <DllImport("shell32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function SHBrowseForFolder(ByRef lpbi As BrowseInfo) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function GetActiveWindow() As IntPtr
    End Function

    ''' <summary>
    ''' lParam is declared as String so that the callback can pass the initial path straight through
    ''' as a marshaled string pointer.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function SetWindowText(ByVal hWnd As IntPtr, ByVal text As String) As Integer
    End Function

#End Region


    ' =========================================================================================================================
    '   Private Members
    ' =========================================================================================================================

#Region "   Private Members"

    ''' <summary>
    ''' ShowDialog ORs m_flags with m_styleFlags; SetFlag changes only m_flags, and the 64 bit that
    ''' m_styleFlags carries is removed at show time on an MTA thread.
    ''' </summary>
    Private m_flags As Integer = 3
    Private m_styleFlags As Integer = 64
    ''' <summary>
    ''' The value is cast to Integer and passed to SHGetSpecialFolderLocation as the folder number,
    ''' so the enum values are used directly; if no item id list comes back, ShowDialog returns
    ''' Cancel without opening the dialog.
    ''' </summary>
    Private m_rootFolder As SpecialFolder = SpecialFolder.Desktop
    ''' <summary>
    ''' The initial path and the status text are read only in BrowseCallbackProc once the dialog
    ''' initializes, and an empty string means that step is skipped.
    ''' </summary>
    Private m_initialPath As String = String.Empty
    Private m_title As String = String.Empty
    Private m_statusText As String = String.Empty
    ''' <summary>
    ''' This is set only after a successful selection; a cancel leaves the previous value here, so
    ''' GetSelectedPath can still return an earlier selection after a later cancel.
    ''' </summary>
    Private m_selectedPath As String = String.Empty

#End Region


    ' =========================================================================================================================
    '   Properties
    ' =========================================================================================================================

#Region "   Properties"

    Public Function GetInitialPath() As String
        Return (m_initialPath)
    End Function

    ''' <summary>
    ''' The new value is not validated and takes effect at the next ShowDialog.
    ''' </summary>
    Public Sub SetInitialPath(ByVal value As String)
        m_initialPath = value
    End Sub

    Public Function GetTitle() As String
        Return (m_title)
    End Function

    Public Sub SetTitle(ByVal value As String)
        m_title = value
    End Sub

    Public Function GetStatusText() As String
        Return (m_statusText)
    End Function

    Public Sub SetStatusText(ByVal value As String)
        m_statusText = value
    End Sub

    Public Function GetSelectedPath() As String
        Return (m_selectedPath)
    End Function

    Public Function GetRootFolder() As SpecialFolder
        Return (m_rootFolder)
    End Function

    ''' <summary>
    ''' The Demand throws before the assignment when callers lack the window permission, so a failed
    ''' call leaves the root folder unchanged.
    ''' </summary>
    Public Sub SetRootFolder(ByVal value As SpecialFolder)
        Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
        permission.Demand()
        m_rootFolder = value
    End Sub

#End Region


    ' =========================================================================================================================
    '   Method
    ' =========================================================================================================================

#Region "   Method"

    ''' <summary>
    '''   Show folder browse dialog box.
    ''' </summary>
    ''' <returns> Dialog result. </returns>
    Public Function ShowDialog() As DialogResult
        ' Passing Nothing makes the other overload use the currently active window as the owner.
        Return (Me.ShowDialog(Nothing))
    End Function

    ''' <summary>
    '''   Show folder browse dialog box.
    ''' </summary>
    ''' <param name="owner"> Owner window of the dialog box. </param>
    ''' <returns> Dialog result. </returns>
    Public Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        Dim hwndOwner As IntPtr
        Dim flags As Integer
        Dim pidlResult As IntPtr
        Dim pidlRoot As IntPtr = IntPtr.Zero

        ' owner window
        If owner IsNot Nothing Then
            hwndOwner = owner.Handle
        Else
            hwndOwner = GetActiveWindow()
        End If

        ' root folder
        SHGetSpecialFolderLocation(hwndOwner, CInt(m_rootFolder), pidlRoot)
        ' The return code of SHGetSpecialFolderLocation is ignored, and success is judged only by
        ' pidlRoot being non-zero.
        If pidlRoot = IntPtr.Zero Then
            Return (DialogResult.Cancel)
        End If

        ' new dialog style needs STA thread
        flags = m_flags Or m_styleFlags
        ' Application.OleRequired initializes OLE for the calling thread and reports its
        ' apartment; on MTA the 64 bit is cleared from the local flags only, so with the defaults
        ' 3 Or 64 = 67 becomes 3, and the fields stay unchanged for later calls.
        If (flags And 64) <> 0 AndAlso Threading.ApartmentState.MTA = Application.OleRequired() Then
            flags = flags And (Not 64)
        End If

        pidlResult = IntPtr.Zero
        Try
            Dim callback As BrowseCallback
            Dim bi As BrowseInfo
            bi = New BrowseInfo()
            ' This 260-byte unmanaged buffer is handed to the dialog as DisplayName and freed as
            ' soon as SHBrowseForFolder returns, before the result is checked.
            Dim buffer As IntPtr = Marshal.AllocHGlobal(260)
            ' The delegate stays referenced by the local variable and by bi for the whole
            ' synchronous SHBrowseForFolder call, so it remains reachable while the shell calls
            ' back into BrowseCallbackProc.
            callback = New BrowseCallback(AddressOf Me.BrowseCallbackProc)
            bi.Owner = hwndOwner
            bi.RootPidl = pidlRoot
            bi.DisplayName = buffer
            bi.Title = m_title
            bi.Flags = flags
            bi.Callback = callback
            bi.Param = IntPtr.Zero
            bi.ImageIndex = 0
            ' This call blocks until the user closes the dialog; a zero result means the user
            ' cancelled.
            pidlResult = SHBrowseForFolder(bi)
            Marshal.FreeHGlobal(buffer)
            If pidlResult = IntPtr.Zero Then
                Return (DialogResult.Cancel)
            End If

            ' get selected path
            Dim sb As StringBuilder = New StringBuilder(260)
            ' A zero result means the chosen item could not be turned into a file system path;
            ' that case is reported as Cancel and m_selectedPath is left unchanged.
            If 0 = SHGetPathFromIDList(pidlResult, sb) Then
                Return (DialogResult.Cancel)
            End If
            m_selectedPath = sb.ToString()
        Finally
            ' free item id lists
            Dim malloc As IShellMalloc = GetMalloc()
            ' The Finally block also runs on each early Return inside Try, so the root list is
            ' released on every path past the root check, and the result list is released only
            ' when one was returned.
            malloc.Free(pidlRoot)
            If pidlResult <> IntPtr.Zero Then
                malloc.Free(pidlResult)
            End If
        End Try

        ' This line is reached only after m_selectedPath has been stored.
        Return (DialogResult.OK)
    End Function

    ''' <summary>
    '''   Show folder browse dialog box with the specified settings.
    ''' </summary>
    ''' <returns> Selected path, or empty string if canceled. </returns>
    Public Function SelectFolder(ByVal initialPath As String, ByVal title As String, ByVal statusText As String) As String
        Return (Me.SelectFolder(Nothing, initialPath, title, statusText))
    End Function

    ''' <summary>
    '''   Show folder browse dialog box with the specified settings.
    ''' </summary>
    ''' <returns> Selected path, or empty string if canceled. </returns>
    Public Function SelectFolder(ByVal owner As IWin32Window, ByVal initialPath As String, ByVal title As String, ByVal statusText As String) As String
        Dim result As DialogResult
        Dim path As String = String.Empty

        ' The three settings are overwritten permanently, so a later ShowDialog call reuses them.
        m_initialPath = initialPath
        m_title = title
        m_statusText = statusText
        result = Me.ShowDialog(owner)
        ' On any result other than OK an empty string is returned rather than the stale
        ' m_selectedPath.
        If result = DialogResult.OK Then
            path = m_selectedPath
        End If

        Return (path)
    End Function

    ''' <summary>
    ''' This returns whatever SHGetMalloc writes into the variable, and the HRESULT is ignored.
    ''' </summary>
    Private Shared Function GetMalloc() As IShellMalloc
        Dim malloc As IShellMalloc = Nothing
        SHGetMalloc(malloc)
        Return (malloc)
    End Function

    ''' <summary>
    ''' A True value ORs the given bits into m_flags and a False value masks them out; other bits
    ''' stay unchanged.
    ''' </summary>
    Private Sub SetFlag(ByVal flag As Integer, ByVal value As Boolean)
        If value Then
            m_flags = m_flags Or flag
        Else
            m_flags = m_flags And (Not flag)
        End If
    End Sub

    ''' <summary>
    ''' Only the message numbered 1 is handled; lParam and lpData are ignored, and 0 is returned for
    ''' every message.
    ''' </summary>
    Private Function BrowseCallbackProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer
        ' BFFM_INITIALIZED
        If msg = 1 Then
            ' The new dialog style has no status line, so the status text is shown as the caption.
            If m_statusText <> String.Empty Then
                SetWindowText(hwnd, m_statusText)
            End If
            ' BFFM_SETSELECTIONA
            If m_initialPath <> String.Empty Then
                ' A wParam of 1 tells the dialog that lParam is a path string rather than an item
                ' id list.
                SendMessage(hwnd, 1126, 1, m_initialPath)
            End If
        End If
        Return (0)
    End Function

#End Region


    ' =========================================================================================================================
    '   Types
    ' =========================================================================================================================

#Region "   Types"

    ''' <summary>
    ''' This signature must match the callback layout the shell calls, because it is marshaled as a
    ''' function pointer through BrowseInfo.
    ''' </summary>
    Private Delegate Function BrowseCallback(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer

    ''' <summary>
    ''' The fields are laid out sequentially in declaration order, so reordering, adding or removing
    ''' a field changes the structure the shell reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=8)> _
    Private Structure BrowseInfo
        Public Owner As IntPtr
        Public RootPidl As IntPtr
        Public DisplayName As IntPtr
        <MarshalAs(UnmanagedType.LPStr)> _
        Public Title As String
        Public Flags As Integer
        <MarshalAs(UnmanagedType.FunctionPtr)> _
        Public Callback As BrowseCallback
        Public Param As IntPtr
        Public ImageIndex As Integer
    End Structure

    ''' <summary>
    ''' The methods are declared in vtable order and marked PreserveSig so that raw values come
    ''' back; ShowDialog calls only Free.
    ''' </summary>
    <ComImport()> <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid("00000002-0000-0000-C000-000000000046")> _
    Private Interface IShellMalloc
        <PreserveSig()> _
        Function Alloc(<[In]()> ByVal cb As Integer) As IntPtr
        <PreserveSig()> _
        Function Realloc(<[In]()> ByVal pv As IntPtr, <[In]()> ByVal cb As Integer) As IntPtr
        <PreserveSig()> _
        Sub Free(<[In]()> ByVal pv As IntPtr)
        <PreserveSig()> _
        Function GetSize(<[In]()> ByVal pv As IntPtr) As Integer
        <PreserveSig()> _
        Function DidAlloc(ByVal pv As IntPtr) As Integer
        <PreserveSig()> _
        Sub HeapMinimize()
    End Interface

#End Region

End Class
