Partial Public NotInheritable Class AboutDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer = Nothing

    Private Sub InitializeComponent()
        Me.labelTitle = New System.Windows.Forms.Label()
        Me.labelMode = New System.Windows.Forms.Label()
        Me.labelDescription = New System.Windows.Forms.Label()
        Me.linkWebsite = New System.Windows.Forms.LinkLabel()
        Me.buttonOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'labelTitle
        '
        Me.labelTitle.Font = New System.Drawing.Font(Me.Font.FontFamily, 14.0!, System.Drawing.FontStyle.Bold)
        Me.labelTitle.Location = New System.Drawing.Point(15, 15)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(370, 30)
        Me.labelTitle.TabIndex = 0
        '
        'labelMode
        '
        Me.labelMode.Location = New System.Drawing.Point(15, 50)
        Me.labelMode.Name = "labelMode"
        Me.labelMode.Size = New System.Drawing.Size(370, 20)
        Me.labelMode.TabIndex = 1
        '
        'labelDescription
        '
        Me.labelDescription.Location = New System.Drawing.Point(15, 75)
        Me.labelDescription.Name = "labelDescription"
        Me.labelDescription.Size = New System.Drawing.Size(370, 110)
        Me.labelDescription.TabIndex = 2
        '
        'linkWebsite
        '
        Me.linkWebsite.Location = New System.Drawing.Point(15, 190)
        Me.linkWebsite.Name = "linkWebsite"
        Me.linkWebsite.Size = New System.Drawing.Size(370, 20)
        Me.linkWebsite.TabIndex = 3
        Me.linkWebsite.TabStop = True
        '
        'buttonOK
        '
        Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.[System]
        Me.buttonOK.Location = New System.Drawing.Point(295, 220)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(90, 23)
        Me.buttonOK.TabIndex = 4
        Me.buttonOK.Text = "OK(&O)"
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.buttonOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonOK
        Me.ClientSize = New System.Drawing.Size(400, 258)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.labelMode)
        Me.Controls.Add(Me.labelDescription)
        Me.Controls.Add(Me.linkWebsite)
        Me.Controls.Add(Me.buttonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub
    Private labelTitle As System.Windows.Forms.Label
    Private labelMode As System.Windows.Forms.Label
    Private labelDescription As System.Windows.Forms.Label
    Private WithEvents linkWebsite As System.Windows.Forms.LinkLabel
    Private buttonOK As System.Windows.Forms.Button
End Class
