''' <summary>
''' An About box that the caller fills through setter methods after construction; SetTitle writes
''' one text to both the window caption and the title label, and the text given to SetLink is what a
''' link click opens.
''' </summary>
Public NotInheritable Class AboutDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub SetTitle(ByVal title As String)
        Me.Text = title
        Me.labelTitle.Text = title
    End Sub

    Public Sub SetMode(ByVal mode As TlsMode)
        Me.labelMode.Text = "FTPS: " & mode.ToString()
    End Sub

    Public Sub SetDescription(ByVal description As String)
        Me.labelDescription.Text = description
    End Sub

    Public Sub SetLink(ByVal url As String)
        Me.linkWebsite.Text = url
    End Sub

    Private Sub linkWebsite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWebsite.LinkClicked
        Try
            ' Any exception from the shell is swallowed, so a link that cannot be opened makes the
            ' click do nothing.
            System.Diagnostics.Process.Start(Me.linkWebsite.Text)
        Catch
        End Try
    End Sub

End Class
