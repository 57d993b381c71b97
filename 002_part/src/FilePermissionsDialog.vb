''' <summary>
''' Lets the user view and edit a Unix-style permission as nine check boxes, a three-digit number
''' box and a symbolic display, keeping all three in step. Every path goes through the two fields
''' _Attribute and _Permission. A typed number goes through ParsePermission, which takes both forms
''' from one PermissionParser. Ticked boxes are summed into a number by
''' SetupFileAttributeFromAttributeControls, and the same parser then turns that number into text.
''' ShowAttributeInAttributeControls writes both fields back to the controls, with
''' _BypassCheckChanged set so its own check-box writes do not re-enter the check handler.
''' </summary>
Public NotInheritable Class FilePermissionsDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Parses the incoming value before the form loads, so the Load handler already has both fields
    ''' to display.
    ''' </summary>
    Public Sub New(ByVal ppPermission As String)
        MyBase.New()
        Me.InitializeComponent()

        Me.ParsePermission(ppPermission)
    End Sub

    ''' <summary>
    ''' Reflects the latest edit in the dialog, not only the value given to the constructor.
    ''' </summary>
    Public ReadOnly Property NumericPermission() As String
        Get
            Return Me._Attribute
        End Get
    End Property

    Public ReadOnly Property SymbolicPermission() As String
        Get
            Return Me._Permission
        End Get
    End Property

#Region "ファイル属性の変更(フォーム)"
    Private _Attribute As String = String.Empty
    Private _Permission As String = String.Empty
    ''' <summary>
    ''' True only while ShowAttributeInAttributeControls writes the boxes; without it each Checked
    ''' assignment there would fire PermissionCheckChanged and rebuild the value from boxes not yet
    ''' all updated.
    ''' </summary>
    Private _BypassCheckChanged As Boolean
    ''' <summary>
    ''' Each Tag is the box's value as it reads in a three-digit permission, so summing the ticked
    ''' tags gives the numeric form directly; the tags must be set before any user check change is
    ''' handled.
    ''' </summary>
    Private Sub InitializeAttributeControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.checkOwnerR.Tag = 400                        'Read(4)
        Me.checkOwnerW.Tag = 200                        'Write(2)
        Me.checkOwnerX.Tag = 100                        'Execute(1)
        Me.checkGroupR.Tag = 40                         'Read(4)
        Me.checkGroupW.Tag = 20                         'Write(2)
        Me.checkGroupX.Tag = 10                         'Execute(1)
        Me.checkOtherR.Tag = 4                          'Read(4)
        Me.checkOtherW.Tag = 2                          'Write(2)
        Me.checkOtherX.Tag = 1                          'Execute(1)

        Me.ShowAttributeInAttributeControls()
    End Sub

    Private Sub PermissionCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                                              checkOwnerR.CheckedChanged, _
                                              checkOwnerW.CheckedChanged, _
                                              checkOwnerX.CheckedChanged, _
                                              checkGroupR.CheckedChanged, _
                                              checkGroupW.CheckedChanged, _
                                              checkGroupX.CheckedChanged, _
                                              checkOtherR.CheckedChanged, _
                                              checkOtherW.CheckedChanged, _
                                              checkOtherX.CheckedChanged
        ' Changes made by the dialog itself are ignored; a user click recomputes both fields from
        ' all nine boxes and redisplays them, which also refreshes the number box and symbolic
        ' display.
        If Me._BypassCheckChanged = False Then
            Me.SetupFileAttributeFromAttributeControls()
            Me.ShowAttributeInAttributeControls()
        End If

    End Sub

    Private Sub NumericPermissionEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles textPermissionNumber.Enter
        ' While the number box has focus, Enter must not press the OK button, so that Enter can
        ' apply the typed value instead.
        Me.AcceptButton = Nothing
    End Sub

    Private Sub SetupAttributeControlByAttribute(ByVal sender As Object, ByVal e As System.EventArgs) Handles textPermissionNumber.Leave
        ' Restores OK as the accept button and parses whatever was typed, so a value not confirmed
        ' with Enter is still applied once focus moves away.
        Me.AcceptButton = Me.buttonAttributeOK
        Me.ParsePermission(Me.textPermissionNumber.Text)
        Me.ShowAttributeInAttributeControls()
    End Sub

    Private Sub SetupAttributeControlByNumeric(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textPermissionNumber.KeyDown
        ' Enter applies the typed number at once and rewrites the box from the parsed result.
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Me.ParsePermission(Me.textPermissionNumber.Text)
            Me.ShowAttributeInAttributeControls()
        End If
    End Sub

    Private Sub SetupAttributeControlByNumeric(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textPermissionNumber.KeyPress
        ' Marks the carriage return as handled so the text box does not process the key press
        ' after KeyDown has already applied the value.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
        End If
    End Sub

    Private Sub ShowAttributeInAttributeControls()
        Me._BypassCheckChanged = True
        Me.textPermissionNumber.Text = Me._Attribute
        Me.textCurrentPermission.Text = Me._Permission

        ' An empty symbolic form clears every box; any other value is read by position and needs
        ' at least nine characters: 0 to 2 for owner, 3 to 5 for group, 6 to 8 for others, each
        ' box ticked only on its exact r, w or x, so "rw-r--r--" ticks owner R and W, group R and
        ' other R.
        If Me._Permission = String.Empty Then
            Me.checkOwnerR.Checked = False
            Me.checkOwnerW.Checked = False
            Me.checkOwnerX.Checked = False
            Me.checkGroupR.Checked = False
            Me.checkGroupW.Checked = False
            Me.checkGroupX.Checked = False
            Me.checkOtherR.Checked = False
            Me.checkOtherW.Checked = False
            Me.checkOtherX.Checked = False
        Else
            'Read before Write before Execute.
            If Me._Permission.Substring(0, 1) = "r" Then
                Me.checkOwnerR.Checked = True
            Else
                Me.checkOwnerR.Checked = False
            End If
            If Me._Permission.Substring(1, 1) = "w" Then
                Me.checkOwnerW.Checked = True
            Else
                Me.checkOwnerW.Checked = False
            End If
            If Me._Permission.Substring(2, 1) = "x" Then
                Me.checkOwnerX.Checked = True
            Else
                Me.checkOwnerX.Checked = False
            End If

            If Me._Permission.Substring(3, 1) = "r" Then
                Me.checkGroupR.Checked = True
            Else
                Me.checkGroupR.Checked = False
            End If
            If Me._Permission.Substring(4, 1) = "w" Then
                Me.checkGroupW.Checked = True
            Else
                Me.checkGroupW.Checked = False
            End If
            If Me._Permission.Substring(5, 1) = "x" Then
                Me.checkGroupX.Checked = True
            Else
                Me.checkGroupX.Checked = False
            End If

            If Me._Permission.Substring(6, 1) = "r" Then
                Me.checkOtherR.Checked = True
            Else
                Me.checkOtherR.Checked = False
            End If
            If Me._Permission.Substring(7, 1) = "w" Then
                Me.checkOtherW.Checked = True
            Else
                Me.checkOtherW.Checked = False
            End If
            If Me._Permission.Substring(8, 1) = "x" Then
                Me.checkOtherX.Checked = True
            Else
                Me.checkOtherX.Checked = False
            End If
        End If

        ' Reset so that later user clicks are handled again.
        Me._BypassCheckChanged = False
    End Sub

    ''' <summary>
    ''' Both fields come from the same parser instance, so the number and text forms match each
    ''' other.
    ''' </summary>
    Private Sub ParsePermission(ByVal permission As String)
        Dim parser As New PermissionParser(permission)
        Me._Attribute = parser.GetNumericForm()
        Me._Permission = parser.GetTextForm()
    End Sub

    Private Sub SetupFileAttributeFromAttributeControls()
        ' Each tag adds into its own decimal digit and no digit can exceed 4+2+1 = 7, so nothing
        ' carries: owner R and W, group R and other R give 400+200+40+4 = 644.
        Dim number As Integer = 0

        If Me.checkOwnerR.Checked = True Then
            number = number + CInt(Me.checkOwnerR.Tag)
        End If
        If Me.checkOwnerW.Checked = True Then
            number = number + CInt(Me.checkOwnerW.Tag)
        End If
        If Me.checkOwnerX.Checked = True Then
            number = number + CInt(Me.checkOwnerX.Tag)
        End If
        If Me.checkGroupR.Checked = True Then
            number = number + CInt(Me.checkGroupR.Tag)
        End If
        If Me.checkGroupW.Checked = True Then
            number = number + CInt(Me.checkGroupW.Tag)
        End If
        If Me.checkGroupX.Checked = True Then
            number = number + CInt(Me.checkGroupX.Tag)
        End If
        If Me.checkOtherR.Checked = True Then
            number = number + CInt(Me.checkOtherR.Tag)
        End If
        If Me.checkOtherW.Checked = True Then
            number = number + CInt(Me.checkOtherW.Tag)
        End If
        If Me.checkOtherX.Checked = True Then
            number = number + CInt(Me.checkOtherX.Tag)
        End If
        ' The "000" format keeps leading zeros, so other read alone becomes "004" rather than "4";
        ' the symbolic form is then taken from this number so both fields agree.
        Me._Attribute = number.ToString("000")
        Dim parser As New PermissionParser(Me._Attribute)
        Me._Permission = parser.GetTextForm()
    End Sub
#End Region
End Class
